Public Class ButtonTests
    Inherits ControlTest

    <Fact>
    Public Sub ClickingSaveRaisesSaveFormOnce()
        Dim save As New swButtonSave
        Dim saves As Integer = 0
        AddHandler save.SaveForm, Sub() saves += 1
        Show(save)
        save.PerformClick()
        Assert.Equal(1, saves)
    End Sub
End Class
