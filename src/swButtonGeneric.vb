''' <summary>
''' Popup-style button with the same 64x64 default as the Close and Save buttons.
''' </summary>
Public Class swButtonGeneric

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.FlatStyle = FlatStyle.Popup

    End Sub

    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            Return New Size(64, 64)
        End Get
    End Property
End Class
