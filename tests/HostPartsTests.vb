Imports Microsoft.Win32

''' <summary>
''' What the controls do through swGlobals, PhraseSubstituter and dbHelper.
''' </summary>
Public Class HostPartsTests
    Inherits ControlTest

    <Fact>
    Public Sub LanguageTranslationShowsTheStoredCaptionAndKeepsTheTextWithoutOne()
        ' Only control 40 has a caption for language 2; control 41 has none, so its text must stay
        ' "Go".
        Sql("INSERT INTO control_translations (language_id, control_id, caption_text) VALUES (2, 40, 'Nom')")
        Dim named As New swLabel With {.Text = "Name", .ZControlId = 40}
        Dim other As New swButton With {.Text = "Go", .ZControlId = 41}
        named.LanguageTranslation(2)
        other.LanguageTranslation(2)
        Assert.Equal("Nom", named.Text)
        Assert.Equal("Go", other.Text)
    End Sub

    <Fact>
    Public Sub AddingAWordPutsEveryUserDictionaryWordOnceIntoCustomDictionary()
        ' Spell checking must be enabled globally before the box is built, and also on the box
        ' itself.
        gEnableSpellchecking = True
        Dim userWords As String = Path.GetTempFileName()
        ' The user dictionary starts with one word, "alpha", which must reach custom_dictionary
        ' along with the added words.
        File.WriteAllText(userWords, "alpha" & Environment.NewLine)
        Dim box As New swTextBox With {.EnableSpellChecking = True}
        box.spellchecker.UserDictionary.FileName = userWords
        box.ZScreenPartId = 5
        Dim menu As ContextMenuStrip = Nothing
        AddHandler box.spellchecker.ContextMenuCreated, Sub(sender, e) menu = e.Menu
        Show(box)
        ' For each unknown word the caret goes to the end and a right press opens the spell
        ' checker's menu; the item that names the word is clicked to add it.
        For Each word As String In {"zzyzx", "qwerk"}
            box.Text = "the " & word
            box.SelectionStart = box.Text.Length
            Raise(box, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 2, 2, 0))
            menu.Items.Cast(Of ToolStripItem)().Single(Function(item) item.Text.Contains(word)).PerformClick()
            menu.Close()
        Next
        File.Delete(userWords)
        ' Three distinct words with ids 1 to 3 show that "alpha" was stored once even though the
        ' add ran twice; the ids are compared as strings.
        Assert.Equal({"alpha", "qwerk", "zzyzx"}, Column("custom_dictionary", "word").OrderBy(Function(w) w))
        Assert.Equal({"1", "2", "3"}, Column("custom_dictionary", "custom_id").OrderBy(Function(w) w))
    End Sub

    <Fact>
    Public Sub TheFirstDropDownOfALearningComboAddsTheLearnedValuesOnce()
        ' Slot 1 is cut down to a single Red entry, so any other entry must come from learned
        ' values.
        ComboBoxValues = {Nothing, New ComboBoxList With {.Description = {"Red"}, .nCodeValue = {1}, .sCodeValue = {"R"}}}
        ' Only dynamic id 7 matches the combo's ZDynamicId, so "Teal" should be added and "Plum"
        ' should not.
        Sql("INSERT INTO learned_values (dynamic_id, learned_value) VALUES (7, 'Teal')")
        Sql("INSERT INTO learned_values (dynamic_id, learned_value) VALUES (8, 'Plum')")
        Dim combo As New swLearningComboBox With {.ZDynamicId = 7, .intComboBoxId = 1}
        Show(combo)
        ' The list opens twice, yet "Teal" must appear once, so only the first drop-down adds the
        ' learned values.
        Raise(combo, "OnDropDown", EventArgs.Empty)
        Raise(combo, "OnDropDown", EventArgs.Empty)
        Assert.Equal({"Red", "Teal"}, combo.Items.Cast(Of Object)().Select(Function(item) combo.GetItemText(item)))
    End Sub

    <Fact>
    Public Sub APanelOfTypeTwoPaintsTheGradient()
        ' Panel type 2 must paint white in the top row and within 3 of LightSteelBlue in the
        ' bottom row, y 99 of 100.
        Dim panel As New swPanel With {.ZPanelType = 2, .Size = New Size(40, 100)}
        Using picture As New Bitmap(40, 100)
            panel.DrawToBitmap(picture, New Rectangle(0, 0, 40, 100))
            Assert.Equal(Color.White.ToArgb(), picture.GetPixel(20, 0).ToArgb())
            Dim bottom As Color = picture.GetPixel(20, 99)
            Assert.InRange(CInt(bottom.R), Color.LightSteelBlue.R - 3, Color.LightSteelBlue.R + 3)
            Assert.InRange(CInt(bottom.B), Color.LightSteelBlue.B - 3, Color.LightSteelBlue.B + 3)
        End Using
    End Sub

    <Fact>
    Public Sub EnteringASubstituterBoxFillsItFromThePhraseSubstituter()
        Dim first As New TextBox
        ' The plain box is shown first so that focus starts there, and Focus on this box is a real
        ' enter; Top 40 keeps the two apart.
        Dim box As New swTextBox With {.sSubstituterTagName = "Surname", .Top = 40}
        Show(first, box)
        ' The watcher types "Smith" into the substituter dialog's only text box and accepts it;
        ' entering the box is what opens that dialog.
        WhenDialogOpens(Of PhraseSubstituter)(Sub(dialog)
                                                   dialog.Controls.OfType(Of TextBox)().Single().Text = "Smith"
                                                   dialog.AcceptButton.PerformClick()
                                               End Sub)
        box.Focus()
        Assert.Equal("Smith", box.Text)
        Assert.Same(box, gLastControl)
    End Sub

    <Fact>
    Public Sub AFileOpenButtonWritesTheChosenFileIntoItsField()
        Dim field As New TextBox
        Dim button As New swFileOpen With {.MyFieldToUpdate = field, .Top = 40}
        Show(field, button)
        ' With AllFiles unset, the dialog must offer an image filter, and the upper-case ".BMP"
        ' name must still be accepted.
        Dim picture As String = ChooseInFileDialog("photo.BMP")
        button.PerformClick()
        Assert.Equal(picture, field.Text)
        Assert.StartsWith("Image Files", ChosenFilter)
    End Sub

    <Fact>
    Public Sub APathOnAMappedDriveBecomesItsUncPath()
        ' A mapped drive is simulated with a RemotePath value under the user's Network\Q key; the
        ' Finally block deletes the key even if an assertion fails.
        Using drive As RegistryKey = Registry.CurrentUser.CreateSubKey("Network\Q")
            drive.SetValue("RemotePath", "\\files\photos")
        End Using
        Try
            ' For Q: the drive letter is replaced by the remote path and the rest is kept; R: has
            ' no key, so its path comes back unchanged.
            Assert.Equal("\\files\photos\2024\a.jpg", GetUNCPath("Q:\2024\a.jpg"))
            Assert.Equal("R:\2024\a.jpg", GetUNCPath("R:\2024\a.jpg"))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree("Network\Q")
        End Try
    End Sub
End Class
