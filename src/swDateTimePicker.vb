' Date picker that shows "No Value" for an empty database date, using 1/1/1800, which equals its
' MinDate, as the marker inside the control. DTFormatter and DTParser have Binding Format and
' Parse signatures. Format turns DBNull into the marker and sets Checked. Parse turns the marker
' or an unchecked box back into DBNull. ValueChanged switches the display between the "No Value"
' custom format and the format captured at construction, and three flags stop these handlers from
' reacting to their own changes.
Imports System.ComponentModel

Public Class swDateTimePicker

    Public strColumnName As String
    Public strTableName As String
    Public intControlId As Integer
    Public bIsKey As Boolean
    Public OriginalFormat As DateTimePickerFormat
    ''' <summary>
    ''' Set by ValueChanged while it restores a date, so that DTFormatter leaves Checked alone for a
    ''' DBNull that arrives meanwhile.
    ''' </summary>
    Private bSkipCheckboxSetting As Boolean = False
    ''' <summary>
    ''' Set when a DBNull is formatted while bInitializing is true; the next ValueChanged then
    ''' forces "No Value" even if the box is checked, and clears this flag.
    ''' </summary>
    Public bStayFalse As Boolean = False
    ''' <summary>
    ''' Guards against re-entry, since ValueChanged assigns Value, which raises ValueChanged again.
    ''' </summary>
    Public bSkipValueChangedFormating As Boolean = False
    Public bInitializing As Boolean = True

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.MinDate = New DateTime(1800, 1, 1)

        ' Read after InitializeComponent, so it holds the designer's Format, which ValueChanged
        ' restores once a real date is shown.
        OriginalFormat = Format

        Me.Checked = False      ' when we initialize we set the checked to false and than based on the value of the datasource
        ' when we bind and change the value of the dboidParent then that will set the value of this checked
    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
       Public Property ZColumnName() As String
        Get
            Return strColumnName
        End Get
        Set(ByVal Value As String)
            strColumnName = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZTableName() As String
        Get
            Return strTableName
        End Get
        Set(ByVal Value As String)
            strTableName = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZControlId() As Integer
        Get
            Return intControlId
        End Get
        Set(ByVal Value As Integer)
            intControlId = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZIsKey() As Boolean
        Get
            Return bIsKey
        End Get
        Set(ByVal Value As Boolean)
            bIsKey = Value
        End Set
    End Property

    Public Sub DTFormatter(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        If e.DesiredType IsNot GetType(System.DateTime) Then
            Exit Sub
        End If
        ' An empty column arrives as DBNull; the off, on, off sequence below leaves the box
        ' unchecked.
        If e.Value.GetType() Is GetType(DBNull) Then
            e.Value = CDate("1/1/1800")
            If Me.bInitializing = True Then bStayFalse = True
            If bSkipCheckboxSetting = False Then
                Me.Checked = False
                Me.Checked = True
                Me.Checked = False
            End If
        Else
            ' A stored value ends checked, unless it is the marker date.
            If e.Value = CDate("1/1/1800") Then
                Me.Checked = False
                Me.Checked = True
                Me.Checked = False
            Else
                Me.Checked = False
                Me.Checked = True
                Me.Checked = False
                Me.Checked = True
            End If
        End If
    End Sub

    Public Sub DTParser(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Dim myString As String
        If e.DesiredType IsNot GetType(System.DateTime) Then
            Exit Sub
        End If
        If e.Value.GetType() IsNot GetType(DateTime) Then
            Exit Sub
        Else
            ' The DateTime is converted to its string form and compared with "1/1/1800"; an
            ' unchecked box also yields DBNull whatever the date.
            myString = CType(e.Value, String)
            If myString.Equals("1/1/1800") Or Me.Checked = False Then
                e.Value = DBNull.Value
            End If
        End If

    End Sub

    Private Sub swDateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ValueChanged
        If Me.bSkipValueChangedFormating = True Then Exit Sub
        If Me.Checked = False Or Me.bStayFalse = True Then
            Me.bSkipValueChangedFormating = True
            Me.bStayFalse = False
            Me.Value = CDate("1/1/1800")
            Me.Format = DateTimePickerFormat.Custom
            Me.CustomFormat = "No Value"
            Me.Checked = True
            Me.Checked = False
            Me.Checked = True
            Me.Checked = False
            Me.bSkipValueChangedFormating = False
        Else
            ' When the box is checked while the value is the marker date, the value jumps to
            ' today, so the user starts from the current date rather than 1800.
            bSkipCheckboxSetting = True
            Me.Format = OriginalFormat
            If Me.Value = CDate("1/1/1800") Then
                Me.Value = Today()
            End If
            bSkipCheckboxSetting = False
        End If
    End Sub

End Class
