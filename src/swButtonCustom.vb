''' <summary>
''' Holds display and lookup data for one button in public fields, of which only MyButtonId is
''' exposed to the designer, through ZButtonId.
''' </summary>
Public Class swButtonCustom
    Public MyColor As Color = Color.Transparent
    Public MyButtonText As String
    Public MyCategory As String
    Public MyPhrase As String
    Public MyButtonId As Integer
    Public MyAllowPhraseEdit As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Set after InitializeComponent, so System style wins over any style the designer code
        ' assigned, and the operating system draws the button face.
        Me.FlatStyle = Windows.Forms.FlatStyle.System
        'Add any initialization after the InitializeComponent() call

    End Sub

    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZButtonId() As Integer
        Get
            Return Me.MyButtonId
        End Get
        Set(ByVal Value As Integer)
            Me.MyButtonId = Value
        End Set
    End Property
    ''' <summary>
    ''' New instances start at 128 by 64 pixels unless a size is assigned.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultSize() As Size
        Get
            Return New Size(128, 64)
        End Get
    End Property
End Class
