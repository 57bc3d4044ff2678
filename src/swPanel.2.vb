' Panel whose type setting chooses between a transparent look and a double-buffered gradient. Type
' 1, the default, allows a transparent back color. Any larger type paints the shared gradient over
' the base painting.
Imports System.ComponentModel
Imports melralin.solutions.globals.swglobals

Public Class swPanel
    Dim intPanelType As Integer = 1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If Me.intPanelType = 1 Then
            ' The type is tested only in the constructor, so a ZPanelType assigned later changes
            ' painting in OnPaint but not these styles.
            Me.SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)
            Me.BackColor = Color.Transparent
        Else
            Me.SetStyle(ControlStyles.DoubleBuffer, True)
            Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
            Me.SetStyle(ControlStyles.UserPaint, True)
            Me.UpdateStyles()
        End If

    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZPanelType() As Integer
        Get
            Return intPanelType
        End Get
        Set(ByVal MyValue As Integer)
            intPanelType = MyValue
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        If intPanelType > 1 Then
            DrawGradientFromPaint(e, Me, gGradientLinearMode1)

        End If


    End Sub

End Class
