''' <summary>
''' Buttons, labels, group boxes, the file-open button and the rich text controls.
''' </summary>
Public Class ButtonTests
    Inherits ControlTest

    <Fact>
    Public Sub ClickingSaveRaisesSaveFormOnce()
        ' The handler counts SaveForm raises; PerformClick fires a single click, so exactly one
        ' raise is expected and a second raise from the same click would fail the test.
        Dim save As New swButtonSave
        Dim saves As Integer = 0
        AddHandler save.SaveForm, Sub() saves += 1
        Show(save)
        save.PerformClick()
        Assert.Equal(1, saves)
    End Sub

    <Fact>
    Public Sub ButtonsTakeTheirCaptionsSizesAndKioskColour()
        ' Kiosk mode is switched on before any button is built, and the colours are checked
        ' without showing the buttons, so the WhiteSmoke back colour must come from construction;
        ' ControlTest's constructor sets the flag back to False for each test.
        gRunAsKiosk = True
        Dim kiosk As New swButton
        Dim close As New swButtonClose
        Dim save As New swButtonSave
        Dim generic As New swButtonGeneric
        Dim custom As New swButtonCustom With {.ZButtonId = 12}
        Assert.Equal(Color.WhiteSmoke, kiosk.BackColor)
        Assert.Equal({"&Close", "&Save"}, {close.Text, save.Text})
        ' Close, Save and generic buttons are expected as 64 by 64 squares, while the custom
        ' button is twice as wide at 128 by 64.
        Assert.Equal({New Size(64, 64), New Size(64, 64), New Size(64, 64), New Size(128, 64)}, {close.Size, save.Size, generic.Size, custom.Size})
        Assert.Equal({FlatStyle.System, FlatStyle.Popup, FlatStyle.System}, {close.FlatStyle, generic.FlatStyle, custom.FlatStyle})
        ' The value given to ZButtonId must read back through MyButtonId; 12 only marks the value.
        Assert.Equal(12, custom.MyButtonId)
    End Sub

    <Fact>
    Public Sub AFailedLookupShowsTheFailureMessageAndKeepsTheCaption()
        ' With no database connection, the caption lookup cannot run; the test expects two message
        ' dialogs instead of an exception, and the caption must stay as it was.
        gDBConnection1 = Nothing
        Dim generic As New swButtonGeneric With {.Text = "Start", .ZControlId = 5}
        Show(generic)
        Dim messages As Integer = 0
        ' One watcher is armed per expected dialog, because each watcher stops its timer after
        ' handling one form, so a count of two needs two watchers.
        For i As Integer = 1 To 2
            WhenDialogOpens(Of Form)(Sub(dialog)
                                         messages += 1
                                         dialog.Close()
                                     End Sub)
        Next
        generic.LanguageTranslation(1)
        Assert.Equal(2, messages)
        Assert.Equal("Start", generic.Text)
    End Sub

    <Fact>
    Public Sub ALabelIsTransparentAndMiddleLeft()
        Dim label As New swLabel
        Assert.Equal(Color.Transparent, label.BackColor)
        Assert.Equal(ContentAlignment.MiddleLeft, label.TextAlign)
    End Sub

    <Fact>
    Public Sub AGroupBoxPaintsTheGradient()
        ' The gradient is checked by sampling pixels: near the bottom (y 95 of 100) red and blue
        ' must be within 8 of LightSteelBlue, and higher up (y 20) red must be more than 40 above
        ' the bottom's, so the top is lighter.
        Dim group As New swGroupBox With {.Size = New Size(40, 100)}
        Using picture As New Bitmap(40, 100)
            group.DrawToBitmap(picture, New Rectangle(0, 0, 40, 100))
            Dim bottom As Color = picture.GetPixel(20, 95)
            Assert.InRange(CInt(bottom.R), Color.LightSteelBlue.R - 8, Color.LightSteelBlue.R + 8)
            Assert.InRange(CInt(bottom.B), Color.LightSteelBlue.B - 8, Color.LightSteelBlue.B + 8)
            Assert.True(picture.GetPixel(20, 20).R > bottom.R + 40)
        End Using
    End Sub

    ''' <summary>
    ''' A text box bound to the column of a new one-row table, the column holding "old".
    ''' </summary>
    Private Shared Function BoundField(ByVal column As String, ByRef table As DataTable) As TextBox
        ' The table goes back by reference so the test can read row 0 after the control writes
        ' through the binding.
        table = New DataTable
        table.Columns.Add(column, GetType(String))
        table.Rows.Add("old")
        Dim field As New TextBox
        ' Binding Text to the column puts "old" into the box, so a later match with the chosen
        ' path shows the box was overwritten.
        field.DataBindings.Add("Text", table, column)
        Return field
    End Function

    <Fact>
    Public Sub AMultiSelectFileOpenRaisesTheChosenNamesAndFillsItsBoundField()
        Dim table As DataTable = Nothing
        Dim field As TextBox = BoundField("Attachment", table)
        ' AllFiles and AllowMultiSelect are expected to give the "Files(*.*)" filter and an event
        ' carrying the chosen names; Top 40 keeps the button clear of the field.
        Dim button As New swFileOpen With {.MyFieldToUpdate = field, .AllFiles = True, .AllowMultiSelect = True, .Top = 40}
        Dim chosen As String() = Nothing
        AddHandler button.UpdateAfterFilesSelected, Sub(names) chosen = names
        Show(field, button)
        ' The dialog watcher is armed before the click, because the file dialog runs modally
        ' inside PerformClick and the test cannot act until it closes.
        Dim notes As String = ChooseInFileDialog("notes.txt")
        button.PerformClick()
        Assert.Equal("Files(*.*)", ChosenFilter)
        Assert.Equal({notes}, chosen)
        ' The field and its bound column receive the full path, while SFile keeps only the bare
        ' file name.
        Assert.Equal({notes, notes, "notes.txt"}, {field.Text, table.Rows(0)("Attachment"), button.SFile})
    End Sub

    <Fact>
    Public Sub AFolderOnlyFileOpenWritesTheChosenFolder()
        Dim table As DataTable = Nothing
        Dim field As TextBox = BoundField("Folder", table)
        ' With ZFolderOnly a folder tree opens instead of the file dialog; the watcher selects the
        ' "Personal" node under the tree's first root and presses OK.
        Dim button As New swFileOpen With {.MyFieldToUpdate = field, .ZFolderOnly = True, .Top = 40}
        Show(field, button)
        WhenDialogOpens(Of Form)(Sub(dialog)
                                     Dim folders As TreeView = Descendants(dialog).OfType(Of TreeView)().First()
                                     folders.SelectedNode = folders.Nodes(0).Nodes.Cast(Of TreeNode)().Single(Function(node) node.Text = "Personal")
                                     Descendants(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "OK").PerformClick()
                                 End Sub)
        button.PerformClick()
        ' The expected value is the Personal special folder, matching the node picked in the
        ' dialog.
        Dim personal As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Assert.Equal({personal, personal}, {field.Text, table.Rows(0)("Folder")})
    End Sub

    <Fact>
    Public Sub EnteringARichTextBoxMakesItTheLastControl()
        ' Only the enter behaviour is asserted: after OnEnter, gLastControl must point to this
        ' box.
        Dim rich As New swRichTextBox With {.ZTableName = "Patient", .ZColumnName = "Notes", .ZControlId = 3, .ZIsKey = True}
        Show(rich)
        Raise(rich, "OnEnter", EventArgs.Empty)
        Assert.Same(rich, gLastControl)
    End Sub

    <Fact>
    Public Sub ARichTextCellRendersThroughTheRuntimeWhichDrawsNothingUnderMono()
        ' Both render paths draw into a new bitmap, which starts fully transparent; the centre
        ' pixel must still be ARGB 0, so neither path painted anything there.
        Dim cell As New RTFCell With {.Text = "Rendered"}
        Show(cell)
        Using picture As New Bitmap(60, 20), g As Graphics = Graphics.FromImage(picture)
            cell.RenderTo(g, New Rectangle(0, 0, 60, 20))
            cell.RenderToDirect(g, New Rectangle(0, 0, 60, 20))
            Assert.Equal(0, picture.GetPixel(30, 10).ToArgb())
        End Using
    End Sub
End Class
