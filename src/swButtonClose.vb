''' <summary>
''' Button captioned Close with Alt+C as its access key. The text sits at the bottom and the default
''' size is 64x64.
''' </summary>
Public Class swButtonClose

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.FlatStyle = FlatStyle.System
        'Add any initialization after the InitializeComponent() call

        Me.Text = "&Close"
        Me.TextAlign = ContentAlignment.BottomCenter
    End Sub

    ''' <summary>
    ''' Applies only to new instances, before any designer or code sets Size.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            Return New Size(64, 64)
        End Get
    End Property
End Class
