Imports Melralin.Solutions.Globals

Public Class swGroupBox
    Inherits System.Windows.Forms.GroupBox
    Public Sub New()
        ' Mono fills a group box's background in its base paint, over the gradient.
        Me.BackColor = Color.Transparent
    End Sub
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' The gradient is drawn before the base paint so the group box border and caption end
        ' up on top of it.
        swGlobals.DrawGradientFromPaint(e, Me, swGlobals.gGradientLinearMode1)
        MyBase.OnPaint(e)
    End Sub
End Class
