' A CheckBox shown as a button, with the same table, column and save-value handling as swCheckBox.
' When checked it always takes swGlobals.gCheckedColor2 as its back colour, and when unchecked it
' goes back to MyColor. It also holds button text, category, phrase and button-id fields, and its
' default size is 128 by 64.
Option Strict On
Option Explicit On 
Imports System.ComponentModel
Imports System.Drawing
Imports melralin.solutions.globals
Public Class swCheckBoxCustom
    Inherits CheckBox

    Public strColumnName As String
    Public strTableName As String
    Public strSaveValue As String
    Public strDatabaseValue As String
    Public intControlId As Integer
    Public bIsKey As Boolean
    'This property should map to Custom_Buttons.Backcolor in the database
    Public ChangeColorWhenChecked As Integer = 1 'Boolean
    ''' <summary>
    ''' Back colour used only when the box is unchecked; the constructor sets Transparent directly,
    ''' so a MyColor set later first shows after an uncheck.
    ''' </summary>
    Public MyColor As System.Drawing.Color = Color.Transparent
    ''' <summary>
    ''' No member of this class reads MyButtonText, MyCategory, MyPhrase, MyOriginalPhrase,
    ''' MyAdminPhrase or MyAllowPhraseEdit.
    ''' </summary>
    Public MyButtonText As String
    Public MyCategory As String
    Public MyPhrase As String = ""
    Public MyOriginalPhrase As String = ""
    Public MyAdminPhrase As String
    Public MyButtonId As Integer
    Public MyAllowPhraseEdit As Boolean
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
    ''' <summary>
    ''' Written by the CheckedChanged handler: the save value while checked, Nothing otherwise.
    ''' </summary>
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

    ''' <summary>
    ''' The value is stored, but the CheckedChanged handler here does not read it, so the highlight
    ''' applies whatever its value.
    ''' </summary>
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
    ''' <summary>
    ''' The only member of this class that reads or writes MyButtonId.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZButtonId() As Integer
        Get
            Return MyButtonId
        End Get
        Set(ByVal value As Integer)
            MyButtonId = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        'Call to allow the control to have a transparent background color
        MyBase.SetStyle(ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        'Set this so the control starts out with a transparent backcolor
        MyBase.BackColor = Color.Transparent
        ' Always a button here, with no kiosk check or flat style, unlike swCheckBox.
        MyBase.Appearance = Windows.Forms.Appearance.Button
    End Sub

    Private Sub swCheckBoxCustom_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CheckedChanged
        ' Indeterminate counts as unchecked, clearing the database value and restoring MyColor.
        If Me.CheckState = CheckState.Checked Then
            ZDatabaseValue = ZSaveValue
            ' Unlike swCheckBox, no ChangeColorWhenChecked test guards this, so every checked box
            ' takes the highlight.
            MyBase.BackColor = swGlobals.gCheckedColor2
        Else
            ZDatabaseValue = Nothing
            MyBase.BackColor = MyColor

        End If

    End Sub
    Private Sub swCheckBoxCustom_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter

        ' Replacing the style drops any bold or italic set at design time, and MouseLeave then
        ' sets Regular.
        Me.Font = New Font(Me.Font, FontStyle.Underline)
    End Sub
    Private Sub swCheckBoxCustom_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave

        Me.Font = New Font(Me.Font, FontStyle.Regular)

    End Sub


    ''' <summary>
    ''' Size given to a new instance when none is set: 128 wide and 64 high.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            Return New Size(128, 64)
        End Get
    End Property

End Class
