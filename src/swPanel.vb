' Panel with two paint modes chosen by its panel type. Type 1, the initial value, makes a
' transparent panel. Higher types paint the swGlobals gradient after the base paint. ZColumnName
' stores a column name alongside the panel.
Imports Melralin.Solutions.Globals

Public Class swPanel
    Private intPanelType As Integer = 1
    Public strColumnName As String = ""

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Checked once during construction, so only the type at this moment decides these styles.
        ' Changing ZPanelType later affects OnPaint but not the styles set here.
        If Me.intPanelType = 1 Then
            Me.SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)
            Me.BackColor = Color.Transparent
        Else
            ' Double buffering, with all painting in WM_PAINT and user painting, lets the gradient
            ' be drawn without flicker.
            Me.SetStyle(ControlStyles.DoubleBuffer, True)
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            Me.SetStyle(ControlStyles.UserPaint, True)
            Me.UpdateStyles()
        End If

        'Add any initialization after the InitializeComponent() call

    End Sub

    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZColumnName() As String
        Get
            Return Me.strColumnName
        End Get
        Set(ByVal Value As String)
            Me.strColumnName = Value
        End Set
    End Property
    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZPanelType() As Integer
        Get
            Return Me.intPanelType
        End Get
        Set(ByVal Value As Integer)
            Me.intPanelType = Value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        ' The base paint runs first and the gradient is drawn over it. Types of 1 or below skip
        ' the gradient.
        If Me.intPanelType > 1 Then
            swGlobals.DrawGradientFromPaint(e, Me, swGlobals.gGradientLinearMode1)
        End If
    End Sub
End Class
