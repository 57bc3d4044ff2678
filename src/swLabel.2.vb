''' <summary>
''' Label with a transparent background and middle-left text. The transparent style is set before
''' BackColor for the same reason as in swRadioButton.
''' </summary>
Public Class swLabel

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)
        Me.BackColor = Color.Transparent
        Me.TextAlign = ContentAlignment.MiddleLeft
    End Sub

End Class
