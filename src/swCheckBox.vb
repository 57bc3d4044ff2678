' A CheckBox that records a table, a column and a save value, and on each change of its checked
' state sets ZDatabaseValue to the save value when checked or to Nothing otherwise. Each Z
' property is designer-serialized and reads and writes one public field, so code may use either
' and sees the same state. The constructor turns on user painting with a transparent back colour,
' or a flat WhiteSmoke button look when swGlobals.gRunAsKiosk is set. LanguageTranslation takes
' the caption as the save value before it swaps in translated text.
Option Strict On
Option Explicit On 
Imports System.ComponentModel
Imports System.Drawing
Imports melralin.solutions.globals
Public Class swCheckBox
    Inherits CheckBox

    Public strColumnName As String
    Public strTableName As String
    Public strSaveValue As String
    ''' <summary>
    ''' Changed only by the CheckedChanged handler, so setting the save value while already checked
    ''' leaves this at its earlier value until the state changes again.
    ''' </summary>
    Public strDatabaseValue As String
    ''' <summary>
    ''' Key passed to swGlobals.GetControlLanguageTranslation, and shown in the message when
    ''' translation fails.
    ''' </summary>
    Public intControlId As Integer
    Public bIsKey As Boolean
    'This property should map to Custom_Buttons.Backcolor in the database
    Public ChangeColorWhenChecked As Integer = 0 'Boolean

    ''' <summary>
    ''' Visible makes the designer write the value into the form's code, so values set at design
    ''' time are restored when the form is built.
    ''' </summary>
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
    Public Property ZDatabaseValue() As String
        Get
            Return strDatabaseValue
        End Get
        Set(ByVal value As String)
            strDatabaseValue = value
        End Set
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZSaveValue() As String
        Get
            Return strSaveValue
        End Get
        Set(ByVal value As String)
            strSaveValue = value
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
    Public Property ZCheckedColor() As Integer
        Get
            Return ChangeColorWhenChecked
        End Get
        Set(ByVal value As Integer)
            ChangeColorWhenChecked = value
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
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        'Call to allow the control to have a transparent background color
        MyBase.SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        'Set this so the control starts out with a transparent backcolor
        MyBase.BackColor = Color.Transparent
        ' The flag is read once, at construction, so changing it later does not restyle controls
        ' that already exist.
        If swGlobals.gRunAsKiosk Then
            MyBase.BackColor = Color.WhiteSmoke
            MyBase.FlatStyle = FlatStyle.Flat
            MyBase.Appearance = Appearance.Button
        End If

    End Sub

    Private Sub swCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CheckedChanged
        ' Indeterminate falls to the Else branch and counts as unchecked, so the database value
        ' becomes Nothing.
        If Me.CheckState = CheckState.Checked Then
            ZDatabaseValue = ZSaveValue
            ' Any value of 1 or more turns the highlight on; the default 0 and negative values
            ' leave the colour alone.
            If Me.ChangeColorWhenChecked > 0 Then
                MyBase.BackColor = swGlobals.gCheckedColor2
            End If
        Else
            ZDatabaseValue = Nothing
            If Me.ChangeColorWhenChecked > 0 Then
                ' Restores the colour the constructor picked: transparent, or WhiteSmoke in kiosk
                ' mode.
                MyBase.BackColor = Color.Transparent
                If swGlobals.gRunAsKiosk Then
                    MyBase.BackColor = Color.WhiteSmoke
                End If
            End If

        End If

    End Sub
    Private Sub swCheckBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter

        ' The new font keeps family and size but takes only this style, so a bold caption loses
        ' bold on hover, and MouseLeave then sets it to Regular.
        Me.Font = New Font(Me.Font, FontStyle.Underline)
    End Sub
    Private Sub swCheckBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave

        Me.Font = New Font(Me.Font, FontStyle.Regular)

    End Sub
    Public Sub LanguageTranslation(ByVal languageId As Integer)
        ' Without a save value set, the caption is captured before it is replaced, so the save
        ' value is the untranslated text. A set save value, or one captured before, is kept.
        If strSaveValue = "" Then strSaveValue = MyBase.Text
        Try


            Dim strText As String = swGlobals.GetControlLanguageTranslation(languageId, intControlId)

            ' An empty result keeps the current caption.
            If strText <> "" Then

                MyBase.Text = strText
            End If
        Catch exp As Exception

            ' On failure the caption stays as it was, two message boxes appear, and the method
            ' returns normally.
            MessageBox.Show("Kiosk Translations Failed. Control ID " + intControlId.ToString + ". Please contact customer service for help.")
            MessageBox.Show(exp.ToString)
        End Try
    End Sub
End Class
