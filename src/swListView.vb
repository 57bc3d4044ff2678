' Details-view list with full-row select, shaded alternate rows, click-to-sort columns and a
' right-click menu. A ListViewColumnSorter built in the constructor orders the items; each column
' click changes its column or direction and then re-sorts. AddRow appends an item and shades every
' second one. The menu is shown on right-click only while ZAllowDelete is on.
Imports Melralin.Solutions.Globals

Public Class swListView
    ''' <summary>
    ''' Alternates 0 and 1 with each AddRow call. Starting at 0, the first row stays plain, the
    ''' second is shaded, the third plain, and so on. Items added through Items.Add directly do not
    ''' advance it.
    ''' </summary>
    Private RowColor As Int16
    Public AllowSorting As Boolean
    Private lvwColumnSorter As ListViewColumnSorter
    Private bAllowDeletes As Boolean
    Private _MyContextMenu As New System.Windows.Forms.ContextMenu

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.FullRowSelect = True
        Me.GridLines = True
        Me.HideSelection = False
        Me.MultiSelect = False
        Me.View = View.Details
        lvwColumnSorter = New ListViewColumnSorter
        ' From here on the list orders items through lvwColumnSorter, and ColumnClick changes its
        ' settings before calling Sort.
        Me.ListViewItemSorter = lvwColumnSorter
        ' Attaches the menu held at construction; assigning ZMyContextMenu later replaces only the
        ' field, not ContextMenu.
        Me.ContextMenu = Me.ZMyContextMenu
    End Sub

    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZAllowDelete() As Boolean
        Get
            Return Me.bAllowDeletes
        End Get
        Set(ByVal Value As Boolean)
            Me.bAllowDeletes = Value
        End Set
    End Property
    ''' <summary>
    ''' Hidden, so the designer does not write this menu into form code.
    ''' </summary>
    <ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> Public Property ZMyContextMenu() As System.Windows.Forms.ContextMenu
        Get
            Return Me._MyContextMenu
        End Get
        Set(ByVal Value As System.Windows.Forms.ContextMenu)
            Me._MyContextMenu = Value
        End Set
    End Property
    ''' <summary>
    ''' Shadows any base member of the same name. The item is added first, and its color is set
    ''' while it is already in the list. Every gColorScheme branch assigns WhiteSmoke, so the scheme
    ''' does not change the shade.
    ''' </summary>
    Public Shadows Sub AddRow(ByVal Row As ListViewItem)
        Me.Items.Add(Row)
        If Me.RowColor = 1 Then
            If swGlobals.gColorScheme = 1 Then
                Row.BackColor = System.Drawing.Color.WhiteSmoke
            ElseIf swGlobals.gColorScheme = 2 Then
                Row.BackColor = System.Drawing.Color.WhiteSmoke
            ElseIf swGlobals.gColorScheme = 3 Then
                Row.BackColor = System.Drawing.Color.WhiteSmoke
            ElseIf swGlobals.gColorScheme = 4 Then
                Row.BackColor = System.Drawing.Color.WhiteSmoke
            Else
                Row.BackColor = System.Drawing.Color.WhiteSmoke
            End If
            Me.RowColor = 0
        Else
            Me.RowColor = 1
        End If
    End Sub
    ''' <summary>
    ''' Clicking the sorted column flips its direction; clicking another column sorts it ascending.
    ''' For example, three clicks on column 2, when another column is sorted, give ascending,
    ''' descending, then ascending.
    ''' </summary>
    Private Sub swListView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles Me.ColumnClick
        ' Determine if clicked column is already the column that is 
        ' being sorted.
        If (e.Column = lvwColumnSorter.SortColumn) Then
            ' Reverse the current sort direction for this column.
            If (lvwColumnSorter.Order = SortOrder.Ascending) Then
                lvwColumnSorter.Order = SortOrder.Descending
            Else
                lvwColumnSorter.Order = SortOrder.Ascending
            End If
        Else
            ' Set the column number that is to be sorted; default to ascending.
            lvwColumnSorter.SortColumn = e.Column
            lvwColumnSorter.Order = SortOrder.Ascending
        End If
        ' Perform the sort with these new sort options.
        Me.Sort()
    End Sub
    Private Sub swListView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If e.Button = MouseButtons.Right AndAlso bAllowDeletes = True Then
            If Me.ZMyContextMenu.MenuItems.Count = 0 Then
                Dim mousePoint As New Point(e.X, e.Y)
                Dim clientPoint As Point
                Dim screenPoint As Point = Me.PointToScreen(mousePoint)
                clientPoint = Me.PointToClient(screenPoint)
                ' Show takes a point relative to Me, so the mouse position from e is used.
                Me.ZMyContextMenu.Show(Me, clientPoint)
            End If
        End If
    End Sub
End Class
