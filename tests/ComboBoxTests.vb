''' <summary>
''' Checks the code-list combo boxes against two lists set up in the constructor: ComboBoxValues
''' slot 1 holds a blank, Red and Blue entry with numeric and string codes, and ComboBoxStaticValues
''' slot 2 holds Yes and No. The tests show the combos, call the load, add, remove and clear
''' methods, and read back the shown text through GetItemText and the codes from the DataTable used
''' as DataSource. An id below one is expected to select the static list, -2 selecting slot 2, and
''' the "Number" data type gives integer codes instead of string codes.
''' </summary>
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
        ' Failures thrown while the combo paints reach Application.ThreadException, so the handler
        ' collects them; the Finally block removes it so that later tests are not affected.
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
        ' Through three repaints the list loads only once, and the blank first entry shows the
        ' sDisplayAllText "(all)".
        Assert.Equal({"(all)", "Red", "Blue"}, Shown(combo))
    End Sub

    Private Shared Function Ids(ByVal combo As ComboBox) As Object()
        ' Column 1 of the bound table holds the codes, so the code type can be checked.
        Return CType(combo.DataSource, DataTable).Rows.Cast(Of DataRow)().Select(Function(row) row(1)).ToArray()
    End Function

    <Fact>
    Public Sub AnIdBelowOneLoadsTheStaticListOnEveryLoadWithIntegerIdsForNumber()
        Dim numbers As New swComboBox With {.ZComboBoxId = -2, .ZDataType = "Number"}
        Dim codes As New swComboBox With {.ZComboBoxId = 1}
        Dim learning As New swLearningComboBox With {.intComboBoxId = -2}
        Show(numbers, codes, learning)
        numbers.LoadComboBoxClearAllFirst()
        learning.ClearCombobox()
        learning.LoadComboBox()
        Assert.Equal({-2, -2}, {numbers.ZComboBoxId, learning.intComboBoxId})
        Assert.Equal({"Yes", "No"}, Shown(numbers))
        Assert.Equal({"Yes", "No"}, Shown(learning))
        Assert.Equal({CObj(1), CObj(0)}, Ids(numbers))
        Assert.Equal({"", "Red", "Blue"}, Shown(codes))
        Assert.Equal({CObj(""), "R", "B"}, Ids(codes))
    End Sub

    <Fact>
    Public Sub AddedItemsGoBeforeTheLastRowAndCanBeRemovedOrCleared()
        Dim combo As New swComboBox With {.ZComboBoxId = 1, .ZDataType = "Number"}
        Show(combo)
        ' AddItem inserts before the last row, so Green with code 7 lands between Red and Blue.
        combo.AddItem(7, "Green")
        Assert.Equal({"", "Red", "Green", "Blue"}, Shown(combo))
        Assert.Equal({CObj(-1), 1, 7, 2}, Ids(combo))
        combo.AddItemString("8", "Red")
        ' RemoveStaticItem removes by shown text; after a second "Red" has been added with code
        ' "8", no Red entry is left.
        combo.RemoveStaticItem("Red")
        Assert.Equal({"", "Green", "Blue"}, Shown(combo))
        ' Reloading brings back the original three entries, and ClearCombobox leaves the combo
        ' empty.
        combo.LoadComboBoxClearAllFirst()
        Assert.Equal({"", "Red", "Blue"}, Shown(combo))
        combo.ClearCombobox()
        Assert.Empty(Shown(combo))
    End Sub
End Class
