' Fills a ComboBox from the global lookup tables ComboBoxValues and ComboBoxStaticValues, chosen
' by intComboBoxId. LoadComboBox builds a two-column DataTable (Display, Id) and binds it to the
' control. The Id column's type follows sDataType. Loading happens on the first paint unless
' columns already exist, and the first drop-down also passes the control to LoadLearningCombo with
' intDynamicId and PopulateFrom. AddItem and AddItemString edit the bound table after loading, and
' ClearCombobox unbinds and empties it so it can be loaded again.
Imports Melralin.Solutions.globals.swglobals
Imports System.ComponentModel

Partial Public Class swLearningComboBox

    Public strColumnName, strTableName As String
    Public intControlId, intComboBoxId As Integer
    Public sDataType As String
    Public bIsKey As Boolean
    Public sDisplayAllText As String
    Public OriginalValue As String = ""
    Public intDynamicId As Integer = -1
    ''' <summary>
    ''' Set after the first drop-down so LoadLearningCombo runs only once; ClearCombobox does not
    ''' reset it.
    ''' </summary>
    Private bDroppedOnce As Boolean
    ''' <summary>
    ''' Set after the first paint that sees a nonzero intComboBoxId, so later paints skip loading.
    ''' </summary>
    Private bPainted As Boolean

    ''' <summary>
    ''' Bound as DataSource by LoadComboBox; the row methods address its columns by index, 0 for
    ''' Display and 1 for Id.
    ''' </summary>
    Private list As New DataTable
    Public PopulateFrom As Integer

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' DropDown style lets the user type text that is not in the list, limited to 500
        ' characters by MaxLength.
        DropDownStyle = ComboBoxStyle.DropDown
        DrawMode = DrawMode.Normal
        MaxLength = 500
    End Sub

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ZColumnName() As String
        Get
            Return strColumnName
        End Get
        Set(ByVal Value As String)
            strColumnName = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ZTableName() As String
        Get
            Return strTableName
        End Get
        Set(ByVal Value As String)
            strTableName = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ZControlId() As Integer
        Get
            Return intControlId
        End Get
        Set(ByVal Value As Integer)
            intControlId = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ZDataType() As String
        Get
            Return sDataType
        End Get
        Set(ByVal Value As String)
            sDataType = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ZDynamicId() As Integer
        Get
            Return intDynamicId
        End Get
        Set(ByVal Value As Integer)
            intDynamicId = Value
        End Set
    End Property

    Public Sub LoadComboBox()
        Dim n As Integer
        'even when combobox is not fixed, there could be a Display All case (-1,'')

        If sDisplayAllText = Nothing Then
            sDisplayAllText = ""
        End If

        ' Columns are added on every call, so the table must have none yet; OnPaint checks the
        ' column count, and ClearCombobox removes the columns first.
        list.Columns.Add(New DataColumn("Display", GetType(String)))
        ' The match is exact, so any other sDataType, including Nothing, gives a String Id column
        ' and reads sCodeValue.
        If sDataType = "Number" Then
            list.Columns.Add(New DataColumn("Id", GetType(Integer)))
        Else
            list.Columns.Add(New DataColumn("Id", GetType(String)))
        End If

        n = 0
        ' An id below 1 selects the static table. The sign is flipped to get its index, so -3
        ' reads ComboBoxStaticValues(3), and flipped back once the list is read.
        If intComboBoxId < 1 Then

            intComboBoxId = intComboBoxId * -1
            While n <= ComboBoxStaticValues(intComboBoxId).Description.GetUpperBound(0)
                list.Rows.Add(list.NewRow)
                list.Rows(n)(0) = ComboBoxStaticValues(intComboBoxId).Description(n)
                If sDataType = "Number" Then
                    list.Rows(n)(1) = ComboBoxStaticValues(intComboBoxId).nCodeValue(n)
                Else
                    list.Rows(n)(1) = ComboBoxStaticValues(intComboBoxId).sCodeValue(n)
                End If
                n += 1
            End While
            intComboBoxId = intComboBoxId * -1

        Else
            While n <= ComboBoxValues(intComboBoxId).Description.GetUpperBound(0)
                list.Rows.Add(list.NewRow)

                ' An entry with code -1 and an empty description is the Display All item and shows
                ' sDisplayAllText instead. Static lists get no such substitution.
                If ComboBoxValues(intComboBoxId).nCodeValue(n) = -1 And ComboBoxValues(intComboBoxId).Description(n) = "" Then
                    list.Rows(n)(0) = sDisplayAllText
                Else
                    list.Rows(n)(0) = ComboBoxValues(intComboBoxId).Description(n)
                End If
                If sDataType = "Number" Then
                    list.Rows(n)(1) = ComboBoxValues(intComboBoxId).nCodeValue(n)
                Else
                    list.Rows(n)(1) = ComboBoxValues(intComboBoxId).sCodeValue(n)
                End If
                n += 1
            End While
        End If
        ' DisplayMember and ValueMember name the two columns built above.
        Me.DataSource = list
        Me.DisplayMember = "Display"
        Me.ValueMember = "Id"

    End Sub

    ''' <summary>
    ''' Inserts before the current last row: a row is appended, the old last row is copied into it,
    ''' and the old last position is overwritten. For rows A, B the result is A, new, B. The table
    ''' must already hold at least one row, as after LoadComboBox.
    ''' </summary>
    Public Sub AddItem(ByVal id As Integer, ByVal desc As String)
        list.Rows.Add(list.NewRow)
        Dim n As Integer = list.Rows.Count
        n -= 1
        list.Rows(n)(1) = list.Rows(n - 1)(1)
        list.Rows(n)(0) = list.Rows(n - 1)(0)
        list.Rows(n - 1)(1) = id
        list.Rows(n - 1)(0) = desc
    End Sub

    ''' <summary>
    ''' Same insertion as AddItem, for lists whose Id column holds strings.
    ''' </summary>
    Public Sub AddItemString(ByVal id As String, ByVal desc As String)
        list.Rows.Add(list.NewRow)
        Dim n As Integer = list.Rows.Count
        n -= 1
        list.Rows(n)(1) = list.Rows(n - 1)(1)
        list.Rows(n)(0) = list.Rows(n - 1)(0)
        list.Rows(n - 1)(1) = id
        list.Rows(n - 1)(0) = desc
    End Sub

    Public Sub ClearCombobox()
        ' The DataSource is released first because a bound ComboBox's Items cannot be cleared
        ' directly. Removing the columns lets a later LoadComboBox call add them again.
        DataSource = Nothing
        list.Columns.Clear()
        list.Rows.Clear()
        Items.Clear()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' Mono paints a ComboBox over and over, so it loads itself on the first paint only, unless
        ' already loaded.
        If intComboBoxId <> Nothing And Not bPainted Then
            If list.Columns.Count = 0 Then LoadComboBox()
            bPainted = True
        End If
    End Sub

    Private Sub swLearningComboBox_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DropDown
        If bDroppedOnce = False Then
            ' Uses the dynamic id and PopulateFrom as they are stored in this control at the
            ' moment of the first drop-down.
            LoadLearningCombo(Me.intDynamicId, Me, PopulateFrom)
            bDroppedOnce = True
        End If
    End Sub
End Class
