' Owner-drawn tab control that colors each tab header by selection and, when bColorTabs is on, by
' whether the page's bound fields hold data. CheckPagesForValues fills TabPageHasData by searching
' each page's controls, entering panels, and reading the first row of the DefaultView of
' myDataset's table named myTableName. Both must be set before it runs. DrawItem then reads that
' array. GetChildren hooks gradient painting onto every page. PassOverTabPages steps the selection
' through every page and the tabs of nested tab controls.
Imports Melralin.Solutions.Globals

Public Class swTabControl
    Private bInitializing As Boolean = True
    Public bColorTabs As Boolean = False
    Public myDataset As New DataSet
    Public myTableName As String
    ''' <summary>
    ''' Holds one flag per tab index and is sized by CheckPagesForValues. It stays Nothing until
    ''' then, and DrawItem treats Nothing as no data.
    ''' </summary>
    Public TabPageHasData() As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' OwnerDrawFixed makes DrawItem fire for each tab header, so swTabControl_DrawItem does
        ' all header drawing.
        Me.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub TabDrawPage(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        swGlobals.DrawGradientFromPaint(e, swGlobals.gGradientLinearMode1)
    End Sub
    ''' <summary>
    ''' Has a Paint handler's signature. Each call attaches TabDrawPage to every page present at
    ''' that time.
    ''' </summary>
    Public Sub GetChildren(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        For Each t As TabPage In TabPages
            AddHandler t.Paint, AddressOf TabDrawPage
        Next
    End Sub
    Private Sub swTabControl_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles MyBase.DrawItem
        Dim gradbr As Brush
        Dim t As System.Windows.Forms.TabPage = TabPages.Item(e.Index)
        Dim rct As Rectangle = GetTabRect(e.Index)
        Dim fnt As Font
        Dim fntbr As Brush
        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Center
        sf.LineAlignment = StringAlignment.Center
        fnt = e.Font
        fntbr = New SolidBrush(e.ForeColor)
        If Not TabPageHasData Is Nothing Then
            ' Pale yellow marks a page found to hold data while coloring is on; any other case
            ' gets WhiteSmoke.
            If Me.bColorTabs And TabPageHasData(e.Index) Then
                gradbr = New SolidBrush(Color.FromArgb(255, 255, 128))
            Else
                gradbr = New SolidBrush(Color.WhiteSmoke)
            End If
        Else
            gradbr = New SolidBrush(Color.WhiteSmoke)
        End If
        ' Selection overrides data coloring: the earlier brush is disposed and replaced with
        ' LightSteelBlue.
        If (e.State And DrawItemState.Selected) <> 0 Then
            gradbr.Dispose()
            gradbr = New SolidBrush(Color.LightSteelBlue)
        End If
        Dim theTitle As String
        theTitle = t.Text
        e.Graphics.FillRectangle(gradbr, e.Bounds)
        Dim strct As Rectangle = e.Bounds
        ' Widens the text box by 2 pixels on each side. For example, bounds 60 wide at x 10 become
        ' 64 wide at x 8, with the title still centered.
        strct.Inflate(2, 0)
        e.Graphics.DrawString(theTitle, fnt, fntbr, strct, sf)

        ' Only the brushes and format created here are disposed; the font belongs to e.
        sf.Dispose()
        gradbr.Dispose()
        fntbr.Dispose()
    End Sub
    Public Sub CheckPagesForValues()
        ' ReDim without Preserve makes a fresh all-False array sized to the current tab count, so
        ' flags from an earlier pass are cleared. For example, 3 tabs give indexes 0 to 2.
        ReDim TabPageHasData(Me.TabPages.Count - 1)
        Dim tp As TabPage
        For Each tp In Me.TabPages
            ' Pages whose Name starts with SkipMe, matched case-sensitively, keep False.
            If Not tp.Name.StartsWith("SkipMe", StringComparison.Ordinal) Then
                If Me.PageHasValues(tp) Then
                    Me.TabPageHasData(Me.TabPages.IndexOf(tp)) = True
                End If
            End If
        Next
        ' Repaints the control so the headers pick up the new flags.
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Searches depth-first and returns True at the first radio button, check box or text box that
    ''' names a column whose value in row 0 of the view is neither DBNull nor an empty string.
    ''' Panels, including types derived from Panel, are entered; other containers are not searched.
    ''' </summary>
    Private Function PageHasValues(ByVal Cntrl As Control) As Boolean
        Dim tCntrl As Control
        For Each tCntrl In Cntrl.Controls
            If TypeOf (tCntrl) Is Panel Then
                If Me.PageHasValues(tCntrl) Then
                    Return True
                End If
            Else
                If TypeOf (tCntrl) Is swRadioButton Then
                    Dim rb As swRadioButton = CType(tCntrl, swRadioButton)
                    If Not rb.ZColumnName = "" Then
                        If Not Me.myDataset.Tables(myTableName).DefaultView(0).Item(rb.ZColumnName) Is DBNull.Value Then
                            If Not Me.myDataset.Tables(myTableName).DefaultView(0).Item(rb.ZColumnName).ToString = "" Then
                                Return True
                            End If
                        End If
                    End If
                ElseIf TypeOf (tCntrl) Is swCheckBox Then
                    Dim cb As swCheckBox = CType(tCntrl, swCheckBox)
                    If Not cb.ZColumnName = "" Then
                        If Not Me.myDataset.Tables(myTableName).DefaultView(0).Item(cb.ZColumnName) Is DBNull.Value Then
                            If Not Me.myDataset.Tables(myTableName).DefaultView(0).Item(cb.ZColumnName).ToString = "" Then
                                Return True
                            End If
                        End If
                    End If
                ElseIf TypeOf (tCntrl) Is swTextBox Then
                    Dim tb As swTextBox = CType(tCntrl, swTextBox)
                    If Not tb.ZColumnName = "" Then
                        If Not Me.myDataset.Tables(myTableName).DefaultView(0).Item(tb.ZColumnName) Is DBNull.Value Then
                            If Not Me.myDataset.Tables(myTableName).DefaultView(0).Item(tb.ZColumnName).ToString = "" Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Selects each page in Me.Controls order. On each page, every direct child TabControl is
    ''' stepped through all its tabs and then reset to index 0. For example, with 3 pages and a
    ''' 4-tab control on page 1, the pages go 0, 1, 2, the nested control goes 0 to 3 and back to 0,
    ''' and the control ends on page 0.
    ''' </summary>
    Public Sub PassOverTabPages()
        Dim k As Integer = 0
        Dim i As Integer = 0
        Me.SuspendLayout()
        For Each tp As Control In Me.Controls
            Me.SelectedIndex = i
            For Each tct As Control In tp.Controls
                If TypeOf (tct) Is TabControl Then
                    With CType(tct, TabControl)
                        .SuspendLayout()
                        k = 0
                        While k < .TabCount
                            .SelectedIndex = k
                            k = k + 1
                        End While
                        .SelectedIndex = 0
                        .ResumeLayout()
                    End With
                End If
            Next
            i = i + 1
        Next
        Me.ResumeLayout()
        Me.SelectedIndex = 0
    End Sub
End Class
