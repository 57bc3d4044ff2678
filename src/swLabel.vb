' Transparent, left-middle aligned label that carries a numeric id used to fetch translated
' captions.
Imports Melralin.Solutions.Globals

Public Class swLabel
    Public intControlId As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' SupportsTransparentBackColor has to be on before BackColor is set to Transparent, or
        ' that assignment throws.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)

        Me.BackColor = Color.Transparent
        Me.TextAlign = ContentAlignment.MiddleLeft
        'Add any initialization after the InitializeComponent() call

    End Sub

    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZControlId() As Integer
        Get
            Return Me.intControlId
        End Get
        Set(ByVal Value As Integer)
            Me.intControlId = Value
        End Set
    End Property
    Public Sub LanguageTranslation(ByVal languageId As Integer)
        Dim x As String = swGlobals.GetControlLanguageTranslation(languageId, Me.intControlId)
        ' An empty lookup result leaves the current Text, so untranslated labels keep their
        ' caption.
        If Not x = "" Then
            Me.Text = x
        End If
    End Sub
End Class
