Imports System.ComponentModel
Imports melralin.solutions.globals.swglobals

''' <summary>
''' Details view with full-row single selection, alternating row shading and sorting by column
''' header.
''' </summary>
Public Class swListView
    ''' <summary>
    ''' Toggles between 0 and 1 on each AddRow call. The first row is unshaded and every second row
    ''' gets the shade.
    ''' </summary>
    Dim RowColor As Int16
    Public AllowSorting As Boolean
    Private lvwColumnSorter As ListViewColumnSorter

    Private _MyContextMenu As New ContextMenu

    Private bAllowDeletes As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.FullRowSelect = True
        Me.GridLines = True
        Me.HideSelection = False
        Me.MultiSelect = False
        Me.View = View.Details
        ' Create an instance of a ListView column sorter and assign it 
        ' to the ListView control.
        lvwColumnSorter = New ListViewColumnSorter()
        ' Sort() in ColumnClick uses this sorter. Because a sorter is set, added items are also
        ' placed by it.
        Me.ListViewItemSorter = lvwColumnSorter


        ' Pass menu to context menu.
        Me.ContextMenu = ZMyContextMenu

        ' Add any initialization after the InitializeComponent() call

    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
        Public Property ZAllowDelete() As Boolean
        Get
            Return bAllowDeletes
        End Get
        Set(ByVal Value As Boolean)
            bAllowDeletes = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Property ZMyContextMenu() As ContextMenu
        Get
            Return _MyContextMenu
        End Get
        Set(ByVal Value As ContextMenu)
            _MyContextMenu = Value
        End Set
    End Property


    Public Sub AddRow(ByVal Row As ListViewItem)
        Me.Items.Add(Row)
        ' Every gColorScheme branch sets WhiteSmoke, so the scheme does not change the shade.
        ' Shading follows insertion order, not display position after sorting.
        If RowColor = 1 Then
            If gColorScheme = 1 Then
                Row.BackColor = Color.WhiteSmoke
            ElseIf gColorScheme = 2 Then
                Row.BackColor = Color.WhiteSmoke
            ElseIf gColorScheme = 3 Then
                Row.BackColor = Color.WhiteSmoke
            ElseIf gColorScheme = 4 Then
                Row.BackColor = Color.WhiteSmoke
            Else
                Row.BackColor = Color.WhiteSmoke
            End If
            RowColor = 0
        Else
            RowColor = 1
        End If
    End Sub

    ''' <summary>
    ''' Clicking the sorted column again flips the direction, and clicking a new column starts
    ''' ascending.
    ''' </summary>
    Private Sub swListView_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) Handles MyBase.ColumnClick
        If e.Column = Me.lvwColumnSorter.SortColumn Then
            ' Reverse the current sort direction for this column.
            If (Me.lvwColumnSorter.Order = SortOrder.Ascending) Then
                Me.lvwColumnSorter.Order = SortOrder.Descending
            Else
                Me.lvwColumnSorter.Order = SortOrder.Ascending
            End If
        Else
            ' Set the column number that is to be sorted; default to ascending.
            Me.lvwColumnSorter.SortColumn = e.Column
            Me.lvwColumnSorter.Order = SortOrder.Ascending
        End If

        ' Perform the sort with these new sort options.
        Me.Sort()
    End Sub

    Private Sub swListView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp


        ' Exits unless deletes are allowed and the menu has no items.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If bAllowDeletes = False Then Exit Sub
            If ZMyContextMenu.MenuItems.Count <> 0 Then Exit Sub

            ' Get clicked postion on Root Control
            Dim clickedPosition As Point = New Point(e.X, e.Y)

            ' Convert the click point from the Root Container into ClickedControl (child)
            Dim clickedPositionAsScreenCoordinates As Point = Me.PointToScreen(clickedPosition)
            Dim clickedPositionAsClientCoordinates As Point = Me.PointToClient(clickedPositionAsScreenCoordinates)

            ' Display the ContextMenu to the user
            ZMyContextMenu.Show(Me, clickedPositionAsClientCoordinates)
        End If

    End Sub


End Class
