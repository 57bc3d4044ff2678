' A button-styled check box with the same column, table and key settings as swCheckBox, plus
' fields for a button's colour, text, category, phrases and id. Checking copies ZSaveValue into
' ZDatabaseValue and paints the background with gCheckedColor2. Unchecking sets ZDatabaseValue to
' Nothing and restores MyColor. Unlike swCheckBox, the constructor always uses the button
' appearance on a transparent background, whatever gRunAsKiosk holds. Hovering underlines the
' text, and a new control defaults to 128 by 64.
Imports melralin.solutions.globals.swglobals
Imports System.ComponentModel


Public Class swCheckBoxCustom

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Appearance = System.Windows.Forms.Appearance.Button

    End Sub 'New

    Public strColumnName As String
    Public strTableName As String
    Public strSaveValue As String
    Public strDatabaseValue As String
    Public intControlId As Integer
    Public bIsKey As Boolean
    ''' <summary>
    ''' The CheckedChanged handler below changes the colour on every check, whatever this value
    ''' holds.
    ''' </summary>
    Public ChangeColorWhenChecked As Integer = 1
    ''' <summary>
    ''' This is the background restored on uncheck. It starts Transparent to match the constructor,
    ''' so a caller that gives the button its own colour should set this field too, or unchecking
    ''' brings back Transparent.
    ''' </summary>
    Public MyColor As System.Drawing.Color = System.Drawing.Color.Transparent
    Public MyButtonText As String
    Public MyCategory As String
    Public MyPhrase As String
    Public MyAdminPhrase As String
    Public MyButtonId As Integer
    Public MyAllowPhraseEdit As Boolean

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZColumnName() As String
        Get
            Return Me.strColumnName
        End Get
        Set(ByVal Value As String)
            Me.strColumnName = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZTableName() As String
        Get
            Return Me.strTableName
        End Get
        Set(ByVal Value As String)
            Me.strTableName = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZDatabaseValue() As String
        Get
            Return Me.strDatabaseValue
        End Get
        Set(ByVal Value As String)
            Me.strDatabaseValue = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZSaveValue() As String
        Get
            Return Me.strSaveValue
        End Get
        Set(ByVal Value As String)
            Me.strSaveValue = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZControlId() As Integer
        Get
            Return Me.intControlId
        End Get
        Set(ByVal Value As Integer)
            Me.intControlId = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZCheckedColor() As Integer
        Get
            Return Me.ChangeColorWhenChecked
        End Get
        Set(ByVal Value As Integer)
            Me.ChangeColorWhenChecked = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZIsKey() As Boolean
        Get
            Return Me.bIsKey
        End Get
        Set(ByVal Value As Boolean)
            Me.bIsKey = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Property ZButtonId() As Integer
        Get
            Return Me.MyButtonId
        End Get
        Set(ByVal Value As Integer)
            Me.MyButtonId = Value
        End Set
    End Property

    ''' <summary>
    ''' Both branches set BackColor every time. For example, with MyColor Red, checking shows
    ''' gCheckedColor2 and unchecking shows Red again, while ZDatabaseValue becomes ZSaveValue or
    ''' Nothing.
    ''' </summary>
    Private Sub swCheckBoxCustom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.CheckedChanged
        If Me.CheckState = System.Windows.Forms.CheckState.Checked Then
            ZDatabaseValue = ZSaveValue
            Me.BackColor = gCheckedColor2
        Else
            ZDatabaseValue = Nothing
            Me.BackColor = MyColor
        End If
    End Sub

    Private Sub swCheckBoxCustom_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        ' The new font carries only the Underline style and replaces whatever style the current
        ' font had, and MouseLeave resets it to Regular.
        Me.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Underline)
    End Sub

    Private Sub swCheckBoxCustom_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        Me.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Regular)
    End Sub

    ''' <summary>
    ''' This size applies when none is given, such as a control newly placed on a form or created in
    ''' code without setting Size.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            Return New System.Drawing.Size(128, 64)
        End Get
    End Property

End Class
