Imports melralin.solutions.globals.swglobals

''' <summary>
''' Button that switches to a WhiteSmoke background in kiosk mode, like the other kiosk-styled
''' controls.
''' </summary>
Public Class swButton

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If gRunAsKiosk Then
            Me.BackColor = Color.WhiteSmoke
        End If
    End Sub

End Class
