Imports System.ComponentModel

Public Class TextBoxTests
    Inherits ControlTest

    Private Shared Function Validates(ByVal box As swTextBox) As Boolean
        Dim e As New CancelEventArgs
        box.eventValidating_validText(box, e)
        Return Not e.Cancel
    End Function

    <Fact>
    Public Sub RequiredFieldsCheckMarksAnEmptyBoxThreeContainersDeep()
        Dim box As New swTextBox With {.Z_Val_Required = True, .Z_Val_FieldReference = "Name"}
        Dim inner As New Panel
        inner.Controls.Add(box)
        Dim group As New GroupBox
        group.Controls.Add(inner)
        Dim outer As New Panel With {.Dock = DockStyle.Fill}
        outer.Controls.Add(group)
        Dim form As Form = Show(outer)
        Assert.False(swTextBox.requiredFieldsCheck(form))
        Assert.Equal("Field Name is Required!", box.erpShowRequired.GetError(box))
        box.Text = "Ann"
        Assert.True(swTextBox.requiredFieldsCheck(form))
    End Sub

    <Fact>
    Public Sub CancelRequiredFieldsCheckSuspendsTheCheckUntilTheFormLoads()
        Dim box As New swTextBox With {.Z_Val_Required = True, .Z_Val_ShowErrorIcon = True}
        Dim form As New Form
        form.Controls.Add(box)
        Forms.Add(form)
        box.erpShowRequired.SetError(box, "Field  is required!")
        swTextBox.cancelrequiredFieldsCheck(form)
        Assert.Equal("", box.erpShowRequired.GetError(box))
        Assert.True(Validates(box))
        form.Show()
        Application.DoEvents()
        Assert.False(Validates(box))
    End Sub
End Class
