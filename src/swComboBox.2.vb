' A drop-down list bound to a two-column DataTable (Display text, Id value) that fills itself from
' shared lookup arrays chosen by ZComboBoxId. A positive id reads ComboBoxValues, a negative one
' reads ComboBoxStaticValues, and zero leaves the box empty. Loading happens on the first paint
' through OnPaint, or by calling LoadComboBox directly. AddItem and AddItemString then insert rows
' into the same table, and ClearCombobox empties it for another load. ZDataType "Number" makes the
' Id column integer and reads nCodeValue, while any other value makes it string and reads
' sCodeValue.
Option Strict On
Option Explicit On 

Imports melralin.solutions.globals.swglobals
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Windows.Forms.Design


Public Class swComboBox

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

        ' DrawMode settings must be set and tested here instead of in
        ' sharedui.InheritDropDownStyleAndDrawMode.  Setting these values in
        ' the OnCreate event causes infinite recursion
        ' The Dropdown style is set to DropDownList to prevent the grid textbox 
        ' from showing up when a cell with the combobox template is clicked
        Me.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.DrawMode = System.Windows.Forms.DrawMode.Normal

    End Sub 'New

    ''' <summary>
    ''' Columns are added without any check, so the table must have none when this runs, either
    ''' fresh or emptied by ClearCombobox. Otherwise the duplicate Display column makes the call
    ''' fail, which is why OnPaint tests the column count first.
    ''' </summary>
    Public Sub LoadComboBox()
        If sDisplayAllText = Nothing Then
            sDisplayAllText = ""
        End If

        list.Columns.Add(New DataColumn("Display", GetType(String)))
        ' Only the exact text "Number" selects an integer Id. Any other value, including Nothing,
        ' gives a string Id filled from sCodeValue.
        If sDataType = "Number" Then
            list.Columns.Add(New DataColumn("Id", GetType(Integer)))
        Else
            list.Columns.Add(New DataColumn("Id", GetType(String)))
        End If

        Dim Counter As Integer
        Counter = 0

        If intComboBoxId < 1 Then
            ' The sign is flipped in place. For example, -3 reads ComboBoxStaticValues(3), and the
            ' field holds -3 again afterwards.
            intComboBoxId = intComboBoxId * -1
            ' Rows are appended one at a time, so Counter is always the index of the row just
            ' added. The code arrays are read at that same index, so each must be at least as long
            ' as Description.
            While Counter <= ComboBoxStaticValues(intComboBoxId).Description.GetUpperBound(0)
                list.Rows.Add(list.NewRow())
                list.Rows(Counter).Item(0) = ComboBoxStaticValues(intComboBoxId).Description(Counter)
                If sDataType = "Number" Then
                    list.Rows(Counter).Item(1) = ComboBoxStaticValues(intComboBoxId).nCodeValue(Counter)
                Else
                    list.Rows(Counter).Item(1) = ComboBoxStaticValues(intComboBoxId).sCodeValue(Counter)
                End If
                Counter = Counter + 1
            End While
            intComboBoxId = intComboBoxId * -1
        Else
            While Counter <= ComboBoxValues(intComboBoxId).Description.GetUpperBound(0)
                list.Rows.Add(list.NewRow())
                ' An entry with code -1 and an empty description shows sDisplayAllText. For
                ' example, an entry (-1, "") with sDisplayAllText "All" appears as "All" while its
                ' Id stays -1.
                If ComboBoxValues(intComboBoxId).nCodeValue(Counter) = -1 And ComboBoxValues(intComboBoxId).Description(Counter) = "" Then
                    list.Rows(Counter).Item(0) = sDisplayAllText
                Else
                    list.Rows(Counter).Item(0) = ComboBoxValues(intComboBoxId).Description(Counter)
                End If
                If sDataType = "Number" Then
                    list.Rows(Counter).Item(1) = ComboBoxValues(intComboBoxId).nCodeValue(Counter)
                Else
                    list.Rows(Counter).Item(1) = ComboBoxValues(intComboBoxId).sCodeValue(Counter)
                End If
                Counter = Counter + 1
            End While
        End If
        ' Binding comes after the rows are filled, and the member names match the two column names
        ' created above.
        Me.DataSource = list
        Me.DisplayMember = "Display"
        Me.ValueMember = "Id"
    End Sub
    ''' <summary>
    ''' The new item goes just before the current last row: an empty row is added and the last row's
    ''' values move down into it. For rows [A, B], AddItem(5, "C") gives [A, C, B]. The table needs
    ''' at least one row, so LoadComboBox must have filled it first.
    ''' </summary>
    Public Sub AddItem(ByVal id As Integer, ByVal desc As String)

        list.Rows.Add(list.NewRow())
        Dim i As Integer
        i = list.Rows.Count
        i = i - 1

        list.Rows(i).Item(1) = list.Rows(i - 1).Item(1)
        list.Rows(i).Item(0) = list.Rows(i - 1).Item(0)

        list.Rows(i - 1).Item(1) = id
        list.Rows(i - 1).Item(0) = desc


    End Sub
    ''' <summary>
    ''' This inserts before the last row in the same way as AddItem, for use with a string Id
    ''' column.
    ''' </summary>
    Public Sub AddItemString(ByVal id As String, ByVal desc As String)

        list.Rows.Add(list.NewRow())
        Dim i As Integer
        i = list.Rows.Count
        i = i - 1

        list.Rows(i).Item(1) = list.Rows(i - 1).Item(1)
        list.Rows(i).Item(0) = list.Rows(i - 1).Item(0)

        list.Rows(i - 1).Item(1) = id
        list.Rows(i - 1).Item(0) = desc


    End Sub
    Public Sub ClearCombobox()
        'Clear list control and table 
        Me.DataSource = Nothing
        list.Columns.Clear()
        list.Rows.Clear()
        Me.Items.Clear()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' Zero means no lookup table is assigned, so nothing is loaded. A ComboBox can be painted
        ' over and over, so it loads itself on the first paint only, unless already loaded.
        If Me.intComboBoxId <> 0 And Not bPainted Then
            ' The column count shows whether LoadComboBox already ran, for example when it was
            ' called directly before the first paint, so the columns are not added twice.
            If list.Columns.Count = 0 Then Call LoadComboBox()
            bPainted = True
        End If
    End Sub


#Region "Custom Properties - Columns and Tables"
    Public strColumnName As String
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZColumnName() As String
        Get
            Return Me.strColumnName
        End Get
        Set(ByVal Value As String)
            Me.strColumnName = Value
        End Set
    End Property


    Public strTableName As String
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZTableName() As String
        Get
            Return Me.strTableName
        End Get
        Set(ByVal Value As String)
            Me.strTableName = Value
        End Set
    End Property

#End Region
#Region "Custom Properties - Control ID"
    Public intControlId As Integer
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZControlId() As Integer
        Get
            Return Me.intControlId
        End Get
        Set(ByVal Value As Integer)
            Me.intControlId = Value
        End Set
    End Property

#End Region
#Region "Custom Properties - ComboBox ID"
    Public intComboBoxId As Integer
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZComboBoxId() As Integer
        Get
            Return Me.intComboBoxId
        End Get
        Set(ByVal Value As Integer)
            Me.intComboBoxId = Value
        End Set
    End Property

#End Region
#Region "Is Key"
    Public bIsKey As Boolean
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZIsKey() As Boolean
        Get
            Return Me.bIsKey
        End Get
        Set(ByVal Value As Boolean)
            Me.bIsKey = Value
        End Set
    End Property

#End Region
#Region "Custom Method - Display All Text"
    ''' <summary>
    ''' This text is shown for (-1, "") entries in ComboBoxValues, and LoadComboBox turns a Nothing
    ''' value into an empty string before any row uses it.
    ''' </summary>
    Public sDisplayAllText As String

#End Region
#Region "Custom Method - Data Type"
    Public sDataType As String
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZDataType() As String
        Get
            Return Me.sDataType
        End Get
        Set(ByVal Value As String)
            Me.sDataType = Value
        End Set
    End Property

#End Region

    Public OriginalValue As String = ""

    ''' <summary>
    ''' The lookup rows bound as DataSource, shared by LoadComboBox, both add methods and
    ''' ClearCombobox.
    ''' </summary>
    Dim list As New DataTable
    Dim bPainted As Boolean


End Class
