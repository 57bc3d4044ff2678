' A drop-down list ComboBox that fills a private two-column DataTable, Display and Id, and binds
' to it by name. Rows come from swGlobals.ComboBoxStaticValues when intComboBoxId is below 1, or
' from swGlobals.ComboBoxValues otherwise. The Id column is Integer when sDataType is "Number" and
' String otherwise. Loading happens on the first paint when no columns exist, or by an explicit
' call. Because LoadComboBox always adds columns, a reload needs LoadComboBoxClearAllFirst or
' ClearCombobox first.
Option Explicit On 

Imports Microsoft.VisualBasic
Imports System
Imports System.ComponentModel
Imports System.Data
Imports melralin.solutions.globals
Public Class swComboBox
    Inherits ComboBox

    Public strColumnName As String
    Public strTableName As String
    Public intControlId As Integer
    'Used on the form for which static or to collect values from dataset.
    Public intComboBoxId As Integer
    ''' <summary>
    ''' Only the exact text "Number" makes the Id column Integer; any other value, Nothing included,
    ''' makes it String.
    ''' </summary>
    Public sDataType As String
    Public bIsKey As Boolean
    ''' <summary>
    ''' Caption shown for an entry whose code is -1 and whose description is empty; Nothing is
    ''' treated as an empty caption.
    ''' </summary>
    Public sDisplayAllText As String
    ''' <summary>
    ''' No member of this class reads or changes this field.
    ''' </summary>
    Public OriginalValue As String = ""
    ''' <summary>
    ''' Backing table for DataSource; OnPaint treats a column count of zero as not yet loaded.
    ''' </summary>
    Private list As New DataTable()
    Private bPainted As Boolean

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZColumnName() As String
        Get
            Return strColumnName
        End Get
        Set(ByVal value As String)
            strColumnName = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZTableName() As String
        Get
            Return strTableName
        End Get
        Set(ByVal value As String)
            strTableName = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZControlId() As Integer
        Get
            Return intControlId
        End Get
        Set(ByVal value As Integer)
            intControlId = value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZComboBoxId() As Integer
        Get
            Return intComboBoxId
        End Get
        Set(ByVal value As Integer)
            intComboBoxId = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZIsKey() As Boolean
        Get
            Return bIsKey
        End Get
        Set(ByVal value As Boolean)
            bIsKey = value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZDataType() As String
        Get
            Return sDataType
        End Get
        Set(ByVal value As String)
            sDataType = value
        End Set
    End Property

    ''' <summary>
    ''' Needed for a reload: adding a second Display column to the table would raise an exception.
    ''' </summary>
    Public Sub LoadComboBoxClearAllFirst()
        list.Columns.Clear()
        list.Clear()
        Call LoadComboBox()
    End Sub

    Public Sub LoadComboBox()
        Dim l As Integer

        If sDisplayAllText = Nothing Then
            sDisplayAllText = ""
        End If

        list.Columns.Add(New DataColumn("Display", GetType(String)))
        If sDataType = "Number" Then

            list.Columns.Add(New DataColumn("Id", GetType(Integer)))

        Else
            list.Columns.Add(New DataColumn("Id", GetType(String)))
        End If


        ' Rows are written by index l, so the table must hold no rows before the loop starts.
        l = 0
        ' An id below 1 selects the static table at the negated index. For example, -3 reads
        ' ComboBoxStaticValues(3), and the field holds -3 again afterwards.
        If intComboBoxId < 1 Then
            ' The field is negated in place and restored after the loop; an exception inside the
            ' loop leaves it holding the positive index.
            intComboBoxId = (intComboBoxId * (-1))
            ' GetUpperBound is inclusive, so three descriptions give l = 0, 1, 2 and three rows.
            While (l <= swGlobals.ComboBoxStaticValues(intComboBoxId).Description.GetUpperBound(0))
                list.Rows.Add(list.NewRow())
                list.Rows(l)(0) = swGlobals.ComboBoxStaticValues(intComboBoxId).Description(l)
                If sDataType = "Number" Then
                    list.Rows(l)(1) = swGlobals.ComboBoxStaticValues(intComboBoxId).nCodeValue(l)
                Else
                    list.Rows(l)(1) = swGlobals.ComboBoxStaticValues(intComboBoxId).sCodeValue(l)
                End If
                l += 1
            End While
            intComboBoxId = (intComboBoxId * (-1))
        Else


            While (l <= swGlobals.ComboBoxValues(intComboBoxId).Description.GetUpperBound(0))
                list.Rows.Add(list.NewRow())
                ' Only the description is replaced; the Id keeps the entry's own code value.
                If swGlobals.ComboBoxValues(intComboBoxId).nCodeValue(l) = -1 And swGlobals.ComboBoxValues(intComboBoxId).Description(l) = "" Then
                    list.Rows(l)(0) = sDisplayAllText
                Else
                    list.Rows(l)(0) = swGlobals.ComboBoxValues(intComboBoxId).Description(l)
                End If
                If sDataType = "Number" Then
                    list.Rows(l)(1) = swGlobals.ComboBoxValues(intComboBoxId).nCodeValue(l)
                Else
                    list.Rows(l)(1) = swGlobals.ComboBoxValues(intComboBoxId).sCodeValue(l)
                End If
                l += 1
            End While
        End If

        ' The table is bound after it is filled, and the member names match the columns added
        ' above.
        Me.DataSource = list
        Me.DisplayMember = "Display"
        Me.ValueMember = "Id"

    End Sub

    ''' <summary>
    ''' Copies the last row into a new row, then writes the item where the last row was. For
    ''' example, A, B, C becomes A, B, X, C. The list must already hold at least one row, or index n
    ''' - 1 is -1.
    ''' </summary>
    Public Sub AddItem(ByVal id As Integer, ByVal desc As String)
        list.Rows.Add(list.NewRow())
        Dim n As Integer = list.Rows.Count
        n = n - 1
        list.Rows(n)(1) = list.Rows(n - 1)(1)
        list.Rows(n)(0) = list.Rows(n - 1)(0)

        list.Rows(n - 1)(1) = id
        list.Rows(n - 1)(0) = desc

    End Sub
    ''' <summary>
    ''' Same insertion before the last row, for string ids; a String Id column takes the text as it
    ''' is.
    ''' </summary>
    Public Sub AddItemString(ByVal id As String, ByVal desc As String)
        list.Rows.Add(list.NewRow())
        Dim n As Integer = list.Rows.Count
        n = n - 1
        list.Rows(n)(1) = list.Rows(n - 1)(1)
        list.Rows(n)(0) = list.Rows(n - 1)(0)

        list.Rows(n - 1)(1) = id
        list.Rows(n - 1)(0) = desc

    End Sub
    Public Sub RemoveStaticItem(ByVal desc As String)
        Dim i As Integer = list.Rows.Count - 1
        Dim lRow As DataRow

        ' Walking from the end keeps removals from shifting rows not yet checked; every row whose
        ' Display equals desc is removed.
        While i >= 0
            lRow = list.Rows(i)
            If lRow(0) = desc Then
                list.Rows.Remove(lRow)
            End If
            i = i - 1

        End While

    End Sub


    Public Sub ClearCombobox()
        ' Unbinding comes first because Items cannot be cleared while DataSource is set.
        DataSource = Nothing
        ' With no columns left, OnPaint will not reload, because bPainted is already true, so
        ' LoadComboBox must be called.
        list.Columns.Clear()
        list.Rows.Clear()
        Items.Clear()

    End Sub


    Public Sub New()
        MyBase.New()
        Call InitializeComponent()

        ' DropDownList stops typing, so only the loaded entries can be selected.
        Me.DropDownStyle = ComboBoxStyle.DropDownList
        Me.DrawMode = DrawMode.Normal
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' 0 means no lookup table, and the list is then left as it is. Mono paints a ComboBox
        ' over and over, so it loads itself on the first paint only, unless already loaded.
        If intComboBoxId <> 0 And Not bPainted Then
            ' bPainted is set even when the list was already loaded, so no later paint triggers a
            ' load.
            If list.Columns.Count = 0 Then LoadComboBox()
            bPainted = True
        End If

    End Sub

End Class
