''' <summary>
''' Exercises the tab control and the list view: tabs are tinted when their pages hold controls with
''' data in row 0, a gradient painter is hooked onto the pages, and a pass walks through each tab
''' and each nested tab. The list view part covers row shading, column sorting and the right-click
''' menu. Two helpers build the pages and the data, and results are read from properties, from
''' selection events or from DrawToBitmap pixels.
''' </summary>
Public Class TabAndListTests
    Inherits ControlTest

    Private Shared Function Page(ByVal name As String, ByVal ParamArray controls() As Control) As TabPage
        ' The caption is also used as the page's Name, so a page can be told apart by Name as well
        ' as by Text.
        Dim tab As New TabPage(name) With {.Name = name}
        tab.Controls.AddRange(controls)
        Return tab
    End Function

    Private Shared Function Patients() As DataSet
        Dim data As New DataSet
        Dim table As DataTable = data.Tables.Add("Patient")
        For Each name As String In {"Name", "Smoker", "Gender", "Notes"}
            table.Columns.Add(name, GetType(String))
        Next
        ' The only row fills Name, Smoker and Gender and leaves Notes empty, so the Notes page has
        ' no data.
        table.Rows.Add("Ann", "Y", "F", "")
        Return data
    End Function

    <Fact>
    Public Sub PagesWithDataInRowZeroAreTintedButNeverSkipMePages()
        Dim panel As New Panel
        ' The radio sits inside a panel, so the Other page is marked only if the data check looks
        ' into nested containers.
        panel.Controls.Add(New swRadioButton With {.ZColumnName = "Gender"})
        Dim tabs As New swTabControl With {.myDataset = Patients(), .myTableName = "Patient", .bColorTabs = True, .Size = New Size(380, 200)}
        tabs.TabPages.AddRange({Page("Details", New swTextBox With {.ZColumnName = "Name"}),
                                Page("SkipMeHabits", New swCheckBox With {.ZColumnName = "Smoker"}),
                                Page("Other", panel),
                                Page("Notes", New swTextBox With {.ZColumnName = "Notes"})})
        Show(tabs)
        ' The last tab is selected before the check, so the selected tab's colour can be told
        ' apart from the data tint.
        tabs.SelectedIndex = 3
        tabs.CheckPagesForValues()
        ' Details and Other have data; SkipMeHabits is False although Smoker holds "Y", and Notes
        ' is empty.
        Assert.Equal({True, False, True, False}, tabs.TabPageHasData)
        Using picture As New Bitmap(380, 200)
            tabs.DrawToBitmap(picture, New Rectangle(0, 0, 380, 200))
            Dim corner = Function(i As Integer) picture.GetPixel(tabs.GetTabRect(i).X + 3, tabs.GetTabRect(i).Y + 3).ToArgb()
            ' Data pages are expected light yellow (255, 255, 128), the SkipMe page WhiteSmoke and
            ' the selected Notes tab LightSteelBlue; each pixel is read 3 in from the corner of
            ' its tab rectangle.
            Assert.Equal({Color.FromArgb(255, 255, 128).ToArgb(), Color.WhiteSmoke.ToArgb(), Color.FromArgb(255, 255, 128).ToArgb(), Color.LightSteelBlue.ToArgb()},
                         {corner(0), corner(1), corner(2), corner(3)})
        End Using
    End Sub

    <Fact>
    Public Sub GetChildrenHooksTheGradientOntoEachPage()
        Dim tabs As New swTabControl With {.Size = New Size(200, 200)}
        tabs.TabPages.AddRange({Page("One"), Page("Two")})
        Show(tabs)
        ' GetChildren gets the tab control and a null second argument; afterwards each page must
        ' paint white at the top and near LightSteelBlue in its bottom row.
        tabs.GetChildren(tabs, Nothing)
        For Each tab As TabPage In tabs.TabPages
            Using picture As New Bitmap(tab.Width, tab.Height)
                tab.DrawToBitmap(picture, New Rectangle(0, 0, tab.Width, tab.Height))
                Assert.Equal(Color.White.ToArgb(), picture.GetPixel(5, 0).ToArgb())
                Assert.InRange(CInt(picture.GetPixel(5, tab.Height - 1).R), Color.LightSteelBlue.R - 4, Color.LightSteelBlue.R + 4)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub PassOverTabPagesVisitsEveryPageAndNestedPageAndEndsOnTheFirst()
        Dim nested As New TabControl
        nested.TabPages.AddRange({Page("A"), Page("B"), Page("C")})
        Dim tabs As New swTabControl
        tabs.TabPages.AddRange({Page("One"), Page("Two", nested), Page("Three")})
        Show(tabs)
        Dim visited As New List(Of String)
        ' Both controls log the selected page's text on every selection change, which records the
        ' order of the visits.
        AddHandler tabs.SelectedIndexChanged, Sub() visited.Add(tabs.SelectedTab.Text)
        AddHandler nested.SelectedIndexChanged, Sub() visited.Add(nested.SelectedTab.Text)
        tabs.PassOverTabPages()
        ' The walk goes to Two, steps through B and C and back to A inside it, then Three, and
        ' ends on One; both controls finish at index 0.
        Assert.Equal({"Two", "B", "C", "A", "Three", "One"}, visited)
        Assert.Equal({0, 0}, {tabs.SelectedIndex, nested.SelectedIndex})
    End Sub

    <Fact>
    Public Sub AddRowShadesEverySecondRowAndAColumnClickSortsThenReverses()
        Dim list As New swListView With {.Size = New Size(200, 120)}
        list.Columns.Add("Name")
        list.Columns.Add("Age")
        ' The rows are added out of order as b/10, a/9 and c/11, so sorting has something to
        ' reorder.
        For Each row As String() In {({"b", "10"}), ({"a", "9"}), ({"c", "11"})}
            list.AddRow(New ListViewItem(row))
        Next
        Show(list)
        Assert.Equal(View.Details, list.View)
        ' AddRow shades only the second row WhiteSmoke, the one at index 1 of three.
        Assert.Equal({False, True, False}, list.Items.Cast(Of ListViewItem)().Select(Function(item) item.BackColor = Color.WhiteSmoke))
        Dim order = Function(column As Integer) list.Items.Cast(Of ListViewItem)().Select(Function(item) item.SubItems(column).Text).ToArray()
        ' The first click on Age sorts the values ascending as text, so "10" comes before "11" and
        ' "9"; a second click reverses the order; a click on Name then sorts that column
        ' ascending.
        Raise(list, "OnColumnClick", New ColumnClickEventArgs(1))
        Assert.Equal({"10", "11", "9"}, order(1))
        Raise(list, "OnColumnClick", New ColumnClickEventArgs(1))
        Assert.Equal({"9", "11", "10"}, order(1))
        Raise(list, "OnColumnClick", New ColumnClickEventArgs(0))
        Assert.Equal({"a", "b", "c"}, order(0))
    End Sub

    <Fact>
    Public Sub TheListViewMenuShowsOnRightClickOnlyWhenDeletesAreAllowed()
        Dim list As New swListView
        Dim popups As Integer = 0
        ' Popup counts whether the menu opened: a right button release opens it only after
        ' ZAllowDelete is set to True.
        AddHandler list.ZMyContextMenu.Popup, Sub() popups += 1
        Show(list)
        Raise(list, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Assert.Equal(0, popups)
        list.ZAllowDelete = True
        Raise(list, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0))
        Assert.Equal(1, popups)
    End Sub
End Class
