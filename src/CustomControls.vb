' Two framework controls get form-wide hooks from swglobals. swRichTextBox carries table, column,
' id and key metadata that the designer serializes, and it records itself in gLastControl when it
' takes focus. swGroupBox paints a gradient behind its standard frame.
Imports System.ComponentModel
Imports melralin.solutions.globals.swglobals

Public Class swRichTextBox
    Inherits System.Windows.Forms.RichTextBox

    Public strColumnName As String
    Public strTableName As String
    Public intControlId As Integer
    Public bIsKey As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' DesignerSerializationVisibility.Visible makes the designer write each Z property into the
    ''' form's generated code, so the public fields they wrap are filled when the form is built.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZColumnName() As String
        Get
            Return strColumnName
        End Get
        Set(ByVal Value As String)
            strColumnName = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZTableName() As String
        Get
            Return strTableName
        End Get
        Set(ByVal Value As String)
            strTableName = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZControlId() As Integer
        Get
            Return intControlId
        End Get
        Set(ByVal Value As Integer)
            intControlId = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZIsKey() As Boolean
        Get
            Return bIsKey
        End Get
        Set(ByVal Value As Boolean)
            bIsKey = Value
        End Set
    End Property


    Private Sub swRichTextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        ' Each time this box gains focus, it replaces whichever control was last stored in the
        ' shared global.
        gLastControl = Me
    End Sub

End Class

Public Class swGroupBox
    Inherits System.Windows.Forms.GroupBox

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        ' The gradient is drawn before the base paint, so the frame and caption land on top of it.
        DrawGradientFromPaint(e, Me, gGradientLinearMode1)
        MyBase.OnPaint(e)

    End Sub

End Class
