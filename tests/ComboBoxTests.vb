Public Class ComboBoxTests
    Inherits ControlTest

    Public Sub New()
        ComboBoxValues = {Nothing, New ComboBoxList With {.Description = {"", "Red", "Blue"}, .nCodeValue = {-1, 1, 2}, .sCodeValue = {"", "R", "B"}}}
        ComboBoxStaticValues = {Nothing, Nothing, New ComboBoxList With {.Description = {"Yes", "No"}, .nCodeValue = {1, 0}, .sCodeValue = {"Y", "N"}}}
    End Sub

    Private Shared Function Shown(ByVal combo As ComboBox) As String()
        Return combo.Items.Cast(Of Object)().Select(Function(item) combo.GetItemText(item)).ToArray()
    End Function

    <Fact>
    Public Sub AComboOnAShownFormLoadsItselfOnceThroughRepaints()
        Dim combo As New swComboBox With {.ZComboBoxId = 1, .sDisplayAllText = "(all)"}
        Dim failures As New List(Of Exception)
        Dim handler As Threading.ThreadExceptionEventHandler = Sub(sender, e) failures.Add(e.Exception)
        AddHandler Application.ThreadException, handler
        Try
            Show(combo)
            For i As Integer = 1 To 3
                combo.Refresh()
                Application.DoEvents()
            Next
        Finally
            RemoveHandler Application.ThreadException, handler
        End Try
        Assert.Empty(failures)
        Assert.Equal({"(all)", "Red", "Blue"}, Shown(combo))
    End Sub
End Class
