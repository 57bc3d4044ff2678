Option Explicit On

Imports System.Windows.Forms

''' <summary>
''' Comparer for ListView.ListViewItemSorter. It compares the SortColumn subitem text
''' case-insensitively, so numbers sort as text and "10" comes before "9".
''' </summary>
Public Class ListViewColumnSorter

    Implements System.Collections.IComparer

    ' Specifies the column to be sorted
    Private ColumnToSort As Integer
    ' Specifies the order in which to sort (i.e. 'Ascending').
    Private OrderOfSort As SortOrder
    ' Case insensitive comparer object
    Private ObjectCompare As System.Collections.CaseInsensitiveComparer


    ' Class constructor.  Initializes various elements

    Public Sub New()
        ' Initialize the column to '0'.
        ColumnToSort = 0
        ' Initialize the sort order to 'none'.
        OrderOfSort = SortOrder.None
        ' Initialize the CaseInsensitiveComparer object.
        ObjectCompare = New System.Collections.CaseInsensitiveComparer()
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim compareResult As Integer

        Dim listviewX, listviewY As ListViewItem

        ' Any object other than a ListViewItem throws an InvalidCastException here.
        listviewX = CType(x, ListViewItem)
        listviewY = CType(y, ListViewItem)

        ' SortColumn must be below every item's SubItems count, or this throws
        ' ArgumentOutOfRangeException.
        compareResult = ObjectCompare.Compare(listviewX.SubItems(ColumnToSort).Text, listviewY.SubItems(ColumnToSort).Text)

        If OrderOfSort = SortOrder.Ascending Then
            Return compareResult
        ElseIf OrderOfSort = SortOrder.Descending Then
            Return -compareResult
        Else
            ' With SortOrder.None every pair is reported equal, so sorting imposes no order.
            Return 0
        End If
    End Function

    Public Property SortColumn() As Integer
        Get
            Return ColumnToSort
        End Get

        Set(ByVal Value As Integer)
            ColumnToSort = Value
        End Set
    End Property
    Public Property Order() As SortOrder
        Get
            Return OrderOfSort
        End Get

        Set(ByVal Value As SortOrder)
            OrderOfSort = Value
        End Set
    End Property
End Class 'ListViewColumnSorter
