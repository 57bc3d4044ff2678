' A check box that carries column, table and key settings and keeps a value ready for saving: when
' checked, ZDatabaseValue takes a copy of ZSaveValue, and when cleared it is set to Nothing. The
' constructor picks a transparent background, or a flat button look on WhiteSmoke when gRunAsKiosk
' is set. The CheckedChanged handler restores that same background on uncheck. A ZCheckedColor
' above zero makes checking paint the control with gCheckedColor2, and hovering underlines the
' text.
Imports melralin.solutions.globals.swglobals
Imports System.ComponentModel


Public Class swCheckBox

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)
        Me.BackColor = System.Drawing.Color.Transparent
        If gRunAsKiosk Then
            Me.BackColor = System.Drawing.Color.WhiteSmoke
            Me.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Me.Appearance = System.Windows.Forms.Appearance.Button
        End If

    End Sub 'New

    ''' <summary>
    ''' These public fields hold the state behind the Z properties below. The properties only
    ''' forward reads and writes, and their attribute lets the designer serialize the values.
    ''' </summary>
    Public strColumnName As String
    Public strTableName As String
    Public strSaveValue As String
    Public strDatabaseValue As String
    Public intControlId As Integer
    Public bIsKey As Boolean
    ''' <summary>
    ''' Zero leaves the background alone when the check changes, and any value above zero turns on
    ''' the checked colour.
    ''' </summary>
    Public ChangeColorWhenChecked As Integer = 0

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

    ''' <summary>
    ''' ZDatabaseValue follows the check state: with ZSaveValue "Y", checking yields "Y" and
    ''' unchecking yields Nothing. Setting Checked from code runs this handler as well.
    ''' </summary>
    Private Sub swCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.CheckedChanged
        If Me.CheckState = System.Windows.Forms.CheckState.Checked Then
            ZDatabaseValue = ZSaveValue
            If ChangeColorWhenChecked > 0 Then
                Me.BackColor = gCheckedColor2
            End If
        Else
            ZDatabaseValue = Nothing
            If ChangeColorWhenChecked > 0 Then
                Me.BackColor = System.Drawing.Color.Transparent
                ' Unchecking returns to the background the constructor chose, which is WhiteSmoke
                ' in kiosk mode and Transparent otherwise.
                If gRunAsKiosk Then
                    Me.BackColor = System.Drawing.Color.WhiteSmoke
                End If
            End If
        End If
    End Sub

    Private Sub swCheckBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        ' The new font is built from the current one but carries only the Underline style,
        ' replacing any other style it had, and MouseLeave sets Regular to undo it.
        Me.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Underline)
    End Sub

    Private Sub swCheckBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        Me.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Regular)
    End Sub

End Class
