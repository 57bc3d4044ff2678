Imports SaveFormEvents

''' <summary>
''' Save button with Alt+S as its access key and a 64x64 default size. It declares the SaveForm
''' event required by ISaveForm.
''' </summary>
Public Class swButtonSave
    Implements SaveFormEvents.ISaveForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.FlatStyle = FlatStyle.System


        Me.Text = "&Save"


    End Sub

    ''' <summary>
    ''' The delegate type comes from ISaveForm, so handlers must match that interface's signature.
    ''' </summary>
    Public Event SaveForm As ISaveForm.SaveFormEventHandler Implements ISaveForm.SaveForm

    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            Return New Size(64, 64)
        End Get
    End Property

End Class
