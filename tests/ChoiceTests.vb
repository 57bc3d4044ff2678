''' <summary>
''' Check boxes, radio buttons and the date picker, bound as a host binds them.
''' </summary>
Public Class ChoiceTests
    Inherits ControlTest

    <Fact>
    Public Sub ACheckBoxHoldsItsSaveValueWhileCheckedAndColoursItself()
        ' When checked, both boxes are expected to report their ZSaveValue as ZDatabaseValue and
        ' to turn gCheckedColor2, the plain box with ZCheckedColor 1 included.
        Dim box As New swCheckBox With {.ZSaveValue = "Y", .ZCheckedColor = 1}
        Dim custom As New swCheckBoxCustom With {.ZSaveValue = "C", .MyColor = Color.Azure}
        Show(box, custom)
        box.Checked = True
        custom.Checked = True
        Assert.Equal({"Y", "C"}, {box.ZDatabaseValue, custom.ZDatabaseValue})
        Assert.Equal({gCheckedColor2, gCheckedColor2}, {box.BackColor, custom.BackColor})
        box.Checked = False
        custom.Checked = False
        Assert.Equal({Nothing, Nothing}, {box.ZDatabaseValue, custom.ZDatabaseValue})
        ' Unchecked, both values go back to Nothing; the plain box returns to Transparent and the
        ' custom box to its own MyColor.
        Assert.Equal({Color.Transparent, Color.Azure}, {box.BackColor, custom.BackColor})
        ' The custom box is drawn as a toggle button sized 128 by 64, like the custom button.
        Assert.Equal(Appearance.Button, custom.Appearance)
        Assert.Equal(New Size(128, 64), custom.Size)
    End Sub

    <Fact>
    Public Sub KioskChoicesLookLikeFlatButtonsAndReturnToWhiteSmoke()
        ' Kiosk mode makes both choices flat WhiteSmoke buttons, and a check followed by an
        ' uncheck must leave them WhiteSmoke.
        gRunAsKiosk = True
        Dim box As New swCheckBox With {.ZCheckedColor = 1}
        Dim radio As New swRadioButton With {.ZCheckedColor = 1, .bInitialized = True}
        Show(box, radio)
        For Each choice As ButtonBase In {box, radio}
            Assert.Equal(Color.WhiteSmoke, choice.BackColor)
            Assert.Equal(FlatStyle.Flat, choice.FlatStyle)
        Next
        Assert.Equal({Appearance.Button, Appearance.Button}, {box.Appearance, radio.Appearance})
        box.Checked = True
        box.Checked = False
        radio.Checked = True
        radio.Checked = False
        Assert.Equal({Color.WhiteSmoke, Color.WhiteSmoke}, {box.BackColor, radio.BackColor})
    End Sub

    <Fact>
    Public Sub HoveringUnderlinesAndTranslationKeepsTheOriginalCaption()
        ' The two stored captions use language 3 and control ids 9 and 10, matching the ZControlId
        ' of each choice.
        Sql("INSERT INTO control_translations (language_id, control_id, caption_text) VALUES (3, 9, 'Fumeur')")
        Sql("INSERT INTO control_translations (language_id, control_id, caption_text) VALUES (3, 10, 'Femme')")
        Dim box As New swCheckBox With {.Text = "Smoker", .ZControlId = 9}
        Dim radio As New swRadioButton With {.Text = "Female", .ZControlId = 10, .ZSaveValue = "F"}
        Show(box, radio)
        ' Mouse enter underlines the font and mouse leave removes the underline, for the check box
        ' and the radio button alike.
        For Each choice As Control In {box, radio}
            Raise(choice, "OnMouseEnter", EventArgs.Empty)
            Assert.True(choice.Font.Underline)
            Raise(choice, "OnMouseLeave", EventArgs.Empty)
            Assert.False(choice.Font.Underline)
        Next
        box.LanguageTranslation(3)
        radio.LanguageTranslation(3)
        ' Translation replaces the check box Text and moves its old Text, "Smoker", into
        ' ZSaveValue, while the radio keeps its own ZSaveValue "F".
        Assert.Equal({"Fumeur", "Smoker", "Femme", "F"}, {box.Text, box.ZSaveValue, radio.Text, radio.ZSaveValue})
        ' A second translation must not overwrite ZSaveValue with the already translated "Fumeur";
        ' "Smoker" stays.
        box.LanguageTranslation(3)
        Assert.Equal("Smoker", box.ZSaveValue)
    End Sub

    ''' <summary>
    ''' Two rows with a null Gender give the tests two distinct targets, so they can see which row a
    ''' radio writes.
    ''' </summary>
    Private Shared Function Patients() As DataSet
        Dim data As New DataSet
        Dim table As DataTable = data.Tables.Add("Patient")
        table.Columns.Add("Gender", GetType(String))
        table.Rows.Add(DBNull.Value)
        table.Rows.Add(DBNull.Value)
        Return data
    End Function

    <Fact>
    Public Sub ARadioButtonWritesItsValueIntoRowZeroOnceInitialized()
        Dim data As DataSet = Patients()
        Dim female As New swRadioButton With {.myDataset = data, .ZTableName = "Patient", .ZColumnName = "Gender", .ZSaveValue = "F", .ZCheckedColor = 3}
        Show(female)
        ' Checked before bInitialized is set, the radio takes gCheckedColor3 (from ZCheckedColor
        ' 3), but row 0 stays DBNull, so no value is written yet.
        female.Checked = True
        Assert.Equal(gCheckedColor3, female.BackColor)
        Assert.Equal(DBNull.Value, data.Tables(0).Rows(0)(0))
        female.Checked = False
        ' The radio is unchecked and checked again after bInitialized is set, so a change of
        ' Checked happens while initialized.
        female.bInitialized = True
        female.Checked = True
        Assert.Equal({"F", "F"}, {data.Tables(0).Rows(0)(0), female.ZDatabaseValue})
        female.Checked = False
        Assert.Equal(Color.Transparent, female.BackColor)
        Raise(female, "OnEnter", EventArgs.Empty)
        Assert.Same(female, gLastControl)
    End Sub

    <Fact>
    Public Sub WithNoRowInTheViewTheRadioButtonWritesTheCurrentRowAndWithNoTableNone()
        Dim data As DataSet = Patients()
        ' The filter matches no row, so the default view is empty and the radio must write into
        ' the current row of the form's binding manager.
        data.Tables(0).DefaultView.RowFilter = "Gender = 'none'"
        Dim male As New swRadioButton With {.myDataset = data, .ZTableName = "Patient", .ZColumnName = "Gender", .ZSaveValue = "M", .bInitialized = True}
        Dim form As Form = Show(male)
        ' Position 1 makes the second row current, so "M" lands in row 1 and row 0 stays DBNull.
        form.BindingContext(data, "Patient").Position = 1
        male.Checked = True
        Assert.Equal({DBNull.Value, CObj("M")}, data.Tables(0).Rows.Cast(Of DataRow)().Select(Function(row) row(0)))
        ' The data set has no "Visit" table, so checking this radio must change neither row.
        Dim female As New swRadioButton With {.myDataset = data, .ZTableName = "Visit", .ZColumnName = "Gender", .ZSaveValue = "F", .bInitialized = True}
        form.Controls.Add(female)
        female.Checked = True
        Assert.Equal({DBNull.Value, CObj("M")}, data.Tables(0).Rows.Cast(Of DataRow)().Select(Function(row) row(0)))
    End Sub

    <Fact>
    Public Sub EraseUnchecksTheRadioButtonAndClearsItsColumn()
        Dim data As DataSet = Patients()
        Dim female As New swRadioButton With {.myDataset = data, .ZTableName = "Patient", .ZColumnName = "Gender", .ZSaveValue = "F", .bInitialized = True}
        Show(female)
        female.Checked = True
        ' The Erase item is found by its text in the radio's context menu; clicking it must
        ' uncheck the radio, clear ZDatabaseValue and put DBNull back into row 0.
        female.ContextMenu.MenuItems.Cast(Of MenuItem)().Single(Function(item) item.Text = "Erase").PerformClick()
        Assert.False(female.Checked)
        Assert.Null(female.ZDatabaseValue)
        Assert.Equal(DBNull.Value, data.Tables(0).Rows(0)(0))
    End Sub

    Private Shared Sub ClickTheCheckBox(ByVal picker As DateTimePicker)
        ' The press and the release both land at x 8 and mid-height, on the picker's check box, so
        ' the pair toggles Checked the way a mouse click does.
        Raise(picker, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 8, picker.Height \ 2, 0))
        Raise(picker, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 8, picker.Height \ 2, 0))
    End Sub

    <Fact>
    Public Sub ADatePickerShowsNoValueForDbNullSavesDbNullUntilCheckedAndChecksARowWithADate()
        Dim table As New DataTable
        table.Columns.Add("Visit", GetType(Date))
        table.Rows.Add(DBNull.Value)
        table.Rows.Add(#3/14/2021#)
        ' DTFormatter and DTParser handle the binding's Format and Parse events, turning DBNull
        ' into an unchecked picker and an unchecked picker back into DBNull.
        Dim picker As New swDateTimePicker With {.ShowCheckBox = True}
        Dim visit As New Binding("Value", table, "Visit", True)
        AddHandler visit.Format, AddressOf picker.DTFormatter
        AddHandler visit.Parse, AddressOf picker.DTParser
        picker.DataBindings.Add(visit)
        picker.bInitializing = False
        Show(picker)
        Assert.False(picker.Checked)
        ' Row 0 holds DBNull, so the picker shows unchecked with the Custom format "No Value", and
        ' writing back must store DBNull, not a date.
        Assert.Equal({DateTimePickerFormat.Custom.ToString(), "No Value"}, {picker.Format.ToString(), picker.CustomFormat})
        visit.WriteValue()
        Assert.Equal(DBNull.Value, table.Rows(0)(0))
        ' On row 1 the picker becomes checked with the Long format and that row's date, and
        ' writing back leaves the stored date unchanged.
        visit.BindingManagerBase.Position = 1
        Assert.True(picker.Checked)
        Assert.Equal({DateTimePickerFormat.Long, #3/14/2021#}, {CObj(picker.Format), picker.Value.Date})
        visit.WriteValue()
        Assert.Equal(#3/14/2021#, table.Rows(1)(0))
        visit.BindingManagerBase.Position = 0
        ' Back on the null row, a click on the check box switches to Long format with today's
        ' date, which is saved; a second click restores "No Value" and saves DBNull.
        ClickTheCheckBox(picker)
        Assert.Equal(DateTimePickerFormat.Long, picker.Format)
        Assert.Equal(Date.Today, picker.Value.Date)
        visit.WriteValue()
        Assert.Equal(Date.Today, CDate(table.Rows(0)(0)).Date)
        ClickTheCheckBox(picker)
        Assert.Equal("No Value", picker.CustomFormat)
        visit.WriteValue()
        Assert.Equal(DBNull.Value, table.Rows(0)(0))
    End Sub
End Class
