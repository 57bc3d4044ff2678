Imports System.ComponentModel

''' <summary>
''' Drives swTextBox through character validation, masks, required checks, binding converters,
''' context menus and phrase hooks, calling protected handlers directly.
''' </summary>
Public Class TextBoxTests
    Inherits ControlTest

    ''' <summary>
    ''' OnValidating is raised with a new CancelEventArgs, and the result is True when the box did
    ''' not set Cancel, meaning focus may leave.
    ''' </summary>
    Private Shared Function Validates(ByVal box As swTextBox) As Boolean
        Dim e As New CancelEventArgs
        Raise(box, "OnValidating", e)
        Return Not e.Cancel
    End Function

    ''' <summary>
    ''' Types at the caret as a keyboard does: the key handler first, then the change.
    ''' </summary>
    Private Shared Sub Type(ByVal box As swTextBox, ByVal keys As String)
        For Each key As Char In keys
            ' Setting SelectedText inserts the character at the caret and moves the caret past it,
            ' so each key lands after the one before.
            box.eventKeyPress_validText(box, New KeyPressEventArgs(key))
            box.SelectedText = key
        Next
    End Sub

    Private Shared Sub Backspace(ByVal box As swTextBox)
        ' Character 8 is backspace; after the handler sees it, the one character before the caret
        ' is selected and removed, and in a masked box the slot is expected back as "_".
        box.eventKeyPress_validText(box, New KeyPressEventArgs(ChrW(8)))
        box.SelectionStart -= 1
        box.SelectionLength = 1
        box.SelectedText = ""
    End Sub

    ''' <summary>
    ''' Separators become "-", so a whole menu can be compared as a list of strings.
    ''' </summary>
    Private Shared Function MenuItems(ByVal menu As ToolStrip) As String()
        Return menu.Items.Cast(Of ToolStripItem)().Select(Function(item) If(TypeOf item Is ToolStripSeparator, "-", item.Text)).ToArray()
    End Function

    <Fact>
    Public Sub AChangeWithARefusedCharacterIsUndoneAndNamed()
        ' Only digits are allowed, and ShowErrorIcon makes erpShowError carry the message for a
        ' refused character.
        Dim box As New swTextBox With {.Z_Val_ValidationMode = swTextBox.ValidationModes.ValidCharacters, .Z_Val_ValidText = "0123456789", .Z_Val_ShowErrorIcon = True}
        Show(box)
        Type(box, "12a")
        ' The "a" is refused: the text stays "12", the caret stays at 2 and the error names the
        ' character.
        Assert.Equal("12", box.Text)
        Assert.Equal(2, box.SelectionStart)
        Assert.Equal("Character ('a') is not allowed!", box.erpShowError.GetError(box))
        ' Inserting "x3y" at position 1 is undone as a whole, the valid 3 included, and the plural
        ' message lists both refused characters.
        box.SelectionStart = 1
        box.SelectedText = "x3y"
        Assert.Equal("12", box.Text)
        Assert.Equal("Characters ('x', 'y') are not allowed!", box.erpShowError.GetError(box))
        ' A valid key afterwards clears the error.
        Type(box, "3")
        Assert.Equal("123", box.Text)
        Assert.Equal("", box.erpShowError.GetError(box))
    End Sub

    <Fact>
    Public Sub InvalidCharactersLettersAndNumbersModesKeepTheirOwnCharacters()
        ' InvalidCharacters turns the list around, so "<" and ">" are refused; Letters keeps
        ' accented letters, the apostrophe, comma and space but drops the digit 1; Numbers keeps
        ' digits, "." and "," but drops "-".
        Dim invalid As New swTextBox With {.Z_Val_ValidationMode = swTextBox.ValidationModes.InvalidCharacters, .Z_Val_ValidText = "<>"}
        Dim letters As New swTextBox With {.Z_Val_ValidationMode = swTextBox.ValidationModes.Letters}
        Dim numbers As New swTextBox With {.Z_Val_ValidationMode = swTextBox.ValidationModes.Numbers}
        Show(invalid, letters, numbers)
        Type(invalid, "ab<c")
        Type(letters, "Ñoño's, é1ü")
        Type(numbers, "1.5,2-3")
        Assert.Equal("abc", invalid.Text)
        Assert.Equal("Ñoño's, éü", letters.Text)
        Assert.Equal("1.5,23", numbers.Text)
    End Sub

    <Fact>
    Public Sub AMaskFillsItsSlotsAndBackspaceRebuildsIt()
        Dim box As New swTextBox With {.Z_Val_MaskEdit = "(###) A-a"}
        Dim dated As New swTextBox With {.Z_Val_MaskEdit = "##/##/####", .Top = 40}
        Show(box, dated)
        ' Each mask slot (#, A, a) shows as "_", while "(", ")", the space and "-" are literals
        ' and stay.
        Assert.Equal("(___) _-_", box.Text)
        box.SelectionStart = 1
        ' From position 1: 5 fills the first digit slot, x is refused, 6 and 7 fill the next two,
        ' the caret passes the literals, B fills A, C is refused by the a slot and c fills it.
        Type(box, "5x67BCc")
        Assert.Equal("(567) B-c", box.Text)
        box.SelectionStart = 3
        ' Backspace at 3 turns the slot before it (the 6) back into "_" and leaves the caret at 2;
        ' the text keeps its length.
        Backspace(box)
        Assert.Equal("(5_7) B-c", box.Text)
        Assert.Equal(2, box.SelectionStart)
        ' ValidText_limpiaMaskEdit resets the box to the blank mask, and ValidText_obtieneValor
        ' loads a whole value into it.
        box.ValidText_limpiaMaskEdit()
        Assert.Equal("(___) _-_", box.Text)
        box.ValidText_obtieneValor("(123) X-y")
        Assert.Equal("(123) X-y", box.Text)
        box.SelectionStart = 1
        ' With KeyDown and KeyUp around the removal, the deleted slot 1 comes back as "_" instead
        ' of shortening the text.
        Raise(box, "OnKeyDown", New KeyEventArgs(Keys.Delete))
        box.SelectionLength = 1
        box.SelectedText = ""
        Raise(box, "OnKeyUp", New KeyEventArgs(Keys.Delete))
        Assert.Equal("(_23) X-y", box.Text)
        ' A full value set straight through Text is kept, while loading an empty value gives the
        ' blank mask.
        box.Text = "(987) Q-r"
        Assert.Equal("(987) Q-r", box.Text)
        box.ValidText_obtieneValor("")
        Assert.Equal("(___) _-_", box.Text)
        ' In the date mask, backspace at 1 clears the first digit and the caret moves to 0.
        dated.ValidText_obtieneValor("17/04/2021")
        dated.SelectionStart = 1
        Backspace(dated)
        Assert.Equal("_7/04/2021", dated.Text)
        Assert.Equal(0, dated.SelectionStart)
    End Sub

    <Fact>
    Public Sub EachMaskSlotKindTakesOnlyItsCharacters()
        Dim box As New swTextBox With {.Z_Val_MaskEdit = "#Aa&$$"}
        Show(box)
        box.SelectionStart = 0
        Type(box, "x7aBCd.e9")
        ' Traced: # refuses x and takes 7; A refuses a and takes B; a refuses C and takes d; &
        ' refuses "." and takes e; $ takes 9; the last $ gets nothing and shows "_".
        Assert.Equal("7Bde9_", box.Text)
    End Sub

    <Fact>
    Public Sub LeavingARegularExpressionBoxSetsOrClearsTheFormatError()
        Dim box As New swTextBox With {.Z_Val_ValidationMode = swTextBox.ValidationModes.RegularExpression}
        Show(box)
        ' Each case is the mode, a valid value, an invalid value and the message ending; Custom
        ' uses the Z_Val_ValidText pattern set below, exactly three digits.
        Dim cases = {
            (swTextBox.RegularExpressionModes.Email, "ann@example.org", "ann.example.org", "Email address."),
            (swTextBox.RegularExpressionModes.Url, "http://example.org/a", "example.org", "URL."),
            (swTextBox.RegularExpressionModes.IP, "10.0.0.255", "10.0.0", "IP."),
            (swTextBox.RegularExpressionModes.Dates, "12/31/2024", "2024-12-31", "Date."),
            (swTextBox.RegularExpressionModes.Zip, "12345-6789", "12345", "Zip code."),
            (swTextBox.RegularExpressionModes.Custom, "123", "12a", "the field.")}
        box.Z_Val_ValidText = "^\d{3}$"
        For Each c In cases
            box.Z_Val_RegExPattern = c.Item1
            ' The invalid value goes first and the valid one second, so each pass shows the error
            ' being set on leave and then cleared; the message is split with vbCr.
            box.Text = c.Item3
            Raise(box, "OnLeave", EventArgs.Empty)
            Assert.Equal("The entered value does not have" & vbCr & "a valid format for " & c.Item4, box.erpShowError.GetError(box))
            box.Text = c.Item2
            Raise(box, "OnLeave", EventArgs.Empty)
            Assert.Equal("", box.erpShowError.GetError(box))
        Next
    End Sub

    <Fact>
    Public Sub ValidatingARequiredBoxCancelsUntilItIsFilled()
        ' The required message names Z_Val_FieldReference; the masked box is required but shows no
        ' error icon.
        Dim box As New swTextBox With {.Z_Val_Required = True, .Z_Val_ShowErrorIcon = True, .Z_Val_FieldReference = "Name"}
        Dim masked As New swTextBox With {.Z_Val_MaskEdit = "##", .Z_Val_Required = True}
        Show(box, masked)
        ' An empty required box cancels validation and shows the error, and OnValidated clears the
        ' error again.
        Assert.False(Validates(box))
        Assert.Equal("Field Name is required!", box.erpShowRequired.GetError(box))
        Raise(box, "OnValidated", EventArgs.Empty)
        Assert.Equal("", box.erpShowRequired.GetError(box))
        box.Text = "Ann"
        Assert.True(Validates(box))
        ' An unfilled mask counts as empty; after "42" it passes, and loading just "4" passes as
        ' well.
        Assert.False(Validates(masked))
        masked.ValidText_obtieneValor("42")
        Assert.True(Validates(masked))
        masked.ValidText_obtieneValor("4")
        Assert.True(Validates(masked))
    End Sub

    ''' <summary>
    ''' A form holding four empty required boxes, each one container deeper than the one before and
    ''' placed ahead of the next container, as Mono's error icons then move that container on.
    ''' </summary>
    Private Function NestedRequiredBoxes(ByRef boxes As swTextBox()) As Form
        ' Four required boxes with error icons, with field references 1 to 4, so each message
        ' tells its box.
        boxes = Enumerable.Range(1, 4).Select(Function(n) New swTextBox With {.Z_Val_Required = True, .Z_Val_ShowErrorIcon = True, .Z_Val_FieldReference = CStr(n)}).ToArray()
        Dim form As New Form
        Forms.Add(form)
        Dim parent As Control = form
        For Each box As swTextBox In boxes
            Dim inner As New Panel
            ' Each box and a new panel go into the current parent, then the panel becomes the
            ' parent: box 1 sits on the form and box 4 inside three panels.
            parent.Controls.AddRange({box, inner})
            parent = inner
        Next
        Return form
    End Function

    <Fact>
    Public Sub RequiredFieldsCheckMarksEveryEmptyBoxFourLevelsDeep()
        Dim boxes As swTextBox() = Nothing
        ' The check runs once on a hidden form and once on a shown one, because showing lets the
        ' error icons move containers; all four boxes must be found either way.
        For Each shown As Boolean In {False, True}
            Dim form As Form = NestedRequiredBoxes(boxes)
            If shown Then form.Show()
            ' requiredFieldsCheck is False while boxes are empty and marks each with "Field n is
            ' Required!", with a capital R unlike the single-box message; once all four are filled
            ' it is True.
            Assert.False(swTextBox.requiredFieldsCheck(form))
            Assert.Equal({"Field 1 is Required!", "Field 2 is Required!", "Field 3 is Required!", "Field 4 is Required!"}, boxes.Select(Function(box) box.erpShowRequired.GetError(box)))
            Array.ForEach(boxes, Sub(box) box.Text = "Ann")
            Assert.True(swTextBox.requiredFieldsCheck(form))
        Next
        Dim masked As New swTextBox With {.Z_Val_MaskEdit = "##", .Z_Val_Required = True}
        ' A masked required box is added at the deepest level: "4_" leaves a slot open and fails
        ' the check, "42" passes.
        boxes(3).Parent.Controls.Add(masked)
        masked.ValidText_obtieneValor("4_")
        Assert.False(swTextBox.requiredFieldsCheck(boxes(0).FindForm()))
        masked.ValidText_obtieneValor("42")
        Assert.True(swTextBox.requiredFieldsCheck(boxes(0).FindForm()))
    End Sub

    <Fact>
    Public Sub CancelRequiredFieldsCheckSuspendsTheCheckUntilTheFormLoads()
        Dim boxes As swTextBox() = Nothing
        Dim form As Form = NestedRequiredBoxes(boxes)
        ' Errors are set on boxes 3 and 4 beforehand, so the cancel call can be seen clearing
        ' them.
        boxes(2).erpShowRequired.SetError(boxes(2), "Field 3 is required!")
        boxes(3).erpShowRequired.SetError(boxes(3), "Field 4 is required!")
        ' cancelrequiredFieldsCheck clears each error and lets each empty box validate; once the
        ' form has been shown and its events pumped, box 4 fails validation again.
        swTextBox.cancelrequiredFieldsCheck(form)
        Assert.Equal({"", "", "", ""}, boxes.Select(Function(box) box.erpShowRequired.GetError(box)))
        Assert.All(boxes, Sub(box) Assert.True(Validates(box)))
        form.Show()
        Application.DoEvents()
        Assert.False(Validates(boxes(3)))
    End Sub

    <Fact>
    Public Sub BindingConvertersShowDbNullAsEmptyAndSaveEmptyAsDbNull()
        Dim table As New DataTable
        table.Columns.Add("Count", GetType(Integer))
        table.Columns.Add("Amount", GetType(Decimal))
        table.Columns.Add("Seen", GetType(Date))
        table.Rows.Add(DBNull.Value, 2.5D, #3/4/2024#)
        Dim count As New swTextBox
        Dim amount As New swTextBox
        Dim seen As New swTextBox With {.Z_Val_MaskEdit = "##/##/####"}
        Dim bindings As New List(Of Binding)
        ' Each tuple pairs a box with its column and its Format and Parse converters; the CType in
        ' the first tuple fixes the delegate type for the other rows.
        For Each pair In {(count, "Count", CType(AddressOf count.IntToString, ConvertEventHandler), CType(AddressOf count.StringToInt, ConvertEventHandler)),
                          (amount, "Amount", AddressOf amount.DecimalToString, AddressOf amount.StringToDecimal),
                          (seen, "Seen", AddressOf seen.DateToString, AddressOf seen.StringToDate)}
            Dim b As New Binding("Text", table, pair.Item2)
            AddHandler b.Format, pair.Item3
            AddHandler b.Parse, pair.Item4
            pair.Item1.DataBindings.Add(b)
            bindings.Add(b)
        Next
        Show(count, amount, seen)
        ' DBNull shows as "", the decimal as "2.5", and the date shows through the mask with
        ' two-digit parts.
        Assert.Equal({"", "2.5", "03/04/2024"}, {count.Text, amount.Text, seen.Text})
        count.Text = "42"
        ' "42" must save as the integer 42, while empty text and a cleared mask both save as
        ' DBNull.
        amount.Text = ""
        seen.ValidText_limpiaMaskEdit()
        bindings.ForEach(Sub(b) b.WriteValue())
        Assert.Equal({CObj(42), DBNull.Value, DBNull.Value}, table.Rows(0).ItemArray)
    End Sub

    <Fact>
    Public Sub RightClickMenusActOnTheBoxAndAddPhrasesForScreenParts()
        Dim plain As New swTextBox With {.Text = "hello"}
        Dim part As New swTextBox With {.ZScreenPartId = 3}
        Show(plain, part)
        ' A right button release builds the edit menu; item 4, Select All, selects all five
        ' characters of "hello".
        Raise(plain, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 2, 2, 0))
        Assert.Equal({"Cut", "Copy", "Paste", "Undo", "Select All"}, MenuItems(plain.ContextMenuStrip))
        plain.ContextMenuStrip.Items(4).PerformClick()
        Assert.Equal(5, plain.SelectionLength)
        plain.ContextMenuStrip.Close()
        ' A box with a screen part adds WorxPhrase and a separator at the top of its menu and
        ' records itself in gWorxPhraseSender.
        Raise(part, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 2, 2, 0))
        Assert.Equal({"WorxPhrase", "-", "Cut", "Copy", "Paste", "Undo", "Select All"}, MenuItems(part.ContextMenuStrip))
        Assert.Same(part, gWorxPhraseSender)
        part.ContextMenuStrip.Close()
        ' With gNotesMiscKey set, the second item reads "Notes" where the separator was.
        gNotesMiscKey = 9
        Raise(part, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 2, 2, 0))
        Assert.Equal("Notes", part.ContextMenuStrip.Items(1).Text)
        part.ContextMenuStrip.Close()
    End Sub

    <Fact>
    Public Sub DoubleClickF9AndTheMenuShowThePhraseWindow()
        ' Both forms go into Forms so that Dispose closes them; the phrase window starts TopMost
        ' so the test can see that flag cleared.
        gWorxPhrase = New Form With {.TopMost = True}
        gMdiWindowHandle = New Form
        Forms.AddRange({gWorxPhrase, gMdiWindowHandle})
        Dim box As New swTextBox With {.ZScreenPartId = 4}
        Show(box)
        ' A double click shows the phrase window only while gDisplayPhrasesOnDoubleClick is set;
        ' once shown it loses TopMost, is owned by gMdiWindowHandle and gets screen part id 4.
        Raise(box, "OnDoubleClick", EventArgs.Empty)
        Assert.False(gWorxPhrase.Visible)
        gDisplayPhrasesOnDoubleClick = True
        Raise(box, "OnDoubleClick", EventArgs.Empty)
        Assert.True(gWorxPhrase.Visible)
        Assert.False(gWorxPhrase.TopMost)
        Assert.Same(gMdiWindowHandle, gWorxPhrase.Owner)
        Assert.Equal(4, gWorxPhraseScreenPartId)
        ' F9 on key up and the first menu item must each show the hidden window again and set the
        ' id from 0 back to 4.
        For Each opening As Action In {Sub() Raise(box, "OnKeyUp", New KeyEventArgs(Keys.F9)),
                                       Sub()
                                           Raise(box, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 2, 2, 0))
                                           box.ContextMenuStrip.Items(0).PerformClick()
                                       End Sub}
            gWorxPhrase.Hide()
            gWorxPhraseScreenPartId = 0
            opening()
            Assert.True(gWorxPhrase.Visible)
            Assert.Equal(4, gWorxPhraseScreenPartId)
        Next
    End Sub

    <Fact>
    Public Sub EnteringABoxPutsTheCaretOnTheFirstSlot()
        Dim other As New TextBox
        Dim box As New swTextBox With {.Z_Val_MaskEdit = "##-##", .Top = 40}
        Show(other, box)
        ' The loaded value fills only the first digit, so the first empty slot is at position 1.
        box.ValidText_obtieneValor("1_-__")
        ' Focus moves away and back so that the box is really entered, which also sets
        ' gLastControl and gWorxPhraseSender.
        other.Focus()
        box.Focus()
        Assert.Equal(1, box.SelectionStart)
        Assert.Same(box, gLastControl)
        Assert.Same(box, gWorxPhraseSender)
    End Sub

    <Fact>
    Public Sub TheSpellCheckerMenuGetsThePhraseAndEditItems()
        ' The main dictionary is chosen when the box is built: each flag is on only while its own
        ' box is constructed, which gives the en-CA and the en-AU files.
        gEnableCanadianSettings = True
        Dim canadian As New swTextBox
        gEnableCanadianSettings = False
        gEnableAustralianSettings = True
        Dim australian As New swTextBox
        gEnableAustralianSettings = False
        Assert.EndsWith("\C1Spell_en-CA.dct", canadian.spellchecker.MainDictionary.FileName)
        Assert.EndsWith("\C1Spell_en-AU.dct", australian.spellchecker.MainDictionary.FileName)

        ' This box is built before gEnableSpellchecking is set, so a right press gives it no spell
        ' menu, while the box built after the flag gets one.
        Dim unchecked As New swTextBox With {.ZScreenPartId = 2, .Text = "zzyzx"}
        gEnableSpellchecking = True
        Dim part As New swTextBox With {.ZScreenPartId = 2, .Text = "zzyzx"}
        Dim menus As New List(Of ContextMenuStrip)
        AddHandler unchecked.spellchecker.ContextMenuCreated, Sub(sender, e) menus.Add(e.Menu)
        AddHandler part.spellchecker.ContextMenuCreated, Sub(sender, e) menus.Add(e.Menu)
        Show(unchecked, part)
        Raise(unchecked, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 2, 2, 0))
        Assert.Empty(menus)
        Raise(part, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, 2, 2, 0))
        ' The spell menu lists the add item for the unknown word, then WorxPhrase and the edit
        ' items, with separators between the groups.
        Assert.Equal({"Add 'zzyzx' to Dictionary", "-", "WorxPhrase", "-", "Cut", "Copy", "Paste", "Undo", "Select All"}, MenuItems(menus.Single()))
        menus.Single().Close()
    End Sub
End Class
