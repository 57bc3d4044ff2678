' Tab control that draws its own tab headers. A selected tab is LightSteelBlue, a tab whose page
' has data is pale yellow when bColorTabs is on, and all others are WhiteSmoke.
' CheckPagesForValues fills TabPageHasData by walking each page's controls and reading their
' columns from row 0 of the myTableName default view, then invalidates to repaint. GetChildren
' hooks the shared gradient onto every page's Paint event. myDataset and myTableName must be set
' before CheckPagesForValues runs.
Imports melralin.solutions.globals.swglobals

Public Class swTabControl
    Private bInitializing As Boolean = True
    Public bColorTabs As Boolean = False
    Public myDataset As New DataSet
    Public myTableName As String
    ''' <summary>
    ''' Stays Nothing until CheckPagesForValues runs, and until then DrawItem treats every tab as
    ''' having no data.
    ''' </summary>
    Public TabPageHasData() As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Sets the System.Windows.Forms.TabControl.DrawMode property to allow 
        ' custom drawing of the tab control.
        MyBase.DrawMode = TabDrawMode.OwnerDrawFixed
        'Add any initialization after the InitializeComponent() call

    End Sub

    ' This event is needed because the engine will not recognize 
    ' that the tabpage is painted and send mouse events to it.
    Public Sub TabDrawPage(ByVal sender As Object, ByVal e As PaintEventArgs)
        DrawGradientFromPaint(e, gGradientLinearMode1)
    End Sub

    ''' <summary>
    ''' Has a Paint handler signature; each call adds another handler to every page, so repeated
    ''' calls draw the gradient once per attached handler.
    ''' </summary>
    Public Sub GetChildren(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim myPage As TabPage
        For Each myPage In Me.TabPages
            AddHandler myPage.Paint, AddressOf TabDrawPage
        Next
    End Sub

    Private Sub swTabControl_DrawItem(ByVal sender As Object, _
    ByVal e As DrawItemEventArgs) Handles MyBase.DrawItem


        Dim tabPage As TabPage = Me.TabPages(e.Index)
        Dim tabBounds As Rectangle = Me.GetTabRect(e.Index)
        Dim stringFormat As New StringFormat()
        stringFormat.Alignment = StringAlignment.Center
        stringFormat.LineAlignment = StringAlignment.Center
        Dim txtFont As Font = e.Font
        Dim txtBrush As New SolidBrush(e.ForeColor)
        Dim myBrush As Brush

        If Not (TabPageHasData Is Nothing) Then
            ' And evaluates both sides, so the array is indexed even when bColorTabs is False.
            If Me.bColorTabs = True And TabPageHasData(e.Index) = True Then
                myBrush = New SolidBrush(Color.FromArgb(255, 255, 128))
            Else
                myBrush = New SolidBrush(Color.WhiteSmoke)
            End If
        Else
            myBrush = New SolidBrush(Color.WhiteSmoke)
        End If


        ' Selection overrides the data color, and the first brush is disposed before it is
        ' replaced.
        If (e.State And DrawItemState.Selected) <> 0 Then
            myBrush.Dispose()
            myBrush = New SolidBrush(Color.LightSteelBlue)
        End If

        Dim strTitle As String = tabPage.Text
        e.Graphics.FillRectangle(myBrush, e.Bounds)
        Dim r As Rectangle = e.Bounds
        ' Widens the rectangle by 2 on each side only: bounds at X 10 with width 60 become X 8
        ' with width 64, and the height is unchanged.
        r.Inflate(2, 0)
        Dim s As Rectangle = New Rectangle(r.X, r.Y, r.Width, r.Height)
        r = s

        e.Graphics.DrawString(strTitle, txtFont, txtBrush, r, stringFormat)
        stringFormat.Dispose()
        myBrush.Dispose()
        txtBrush.Dispose()

    End Sub

    Public Sub CheckPagesForValues()
        Dim myTabPage As TabPage
        ' Using Count - 1 as the upper bound gives one False entry per tab, and an empty array
        ' when there are no tabs.
        ReDim TabPageHasData(Me.TabPages.Count - 1)
        For Each myTabPage In Me.TabPages
            If PageHasValues(myTabPage) Then
                ' Indexed by the page's tab position, which DrawItem's e.Index gives.
                TabPageHasData(Me.TabPages.IndexOf(myTabPage)) = True
            End If
        Next
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Searches direct children and recurses only into Panels. It returns True at the first
    ''' swRadioButton, swCheckBox or swTextBox whose column in row 0 is neither DBNull nor an empty
    ''' string, and skips controls with no ZColumnName.
    ''' </summary>
    Private Function PageHasValues(ByVal Cntrl As Control) As Boolean
        Dim aCntrl As Control
        For Each aCntrl In Cntrl.Controls

            If TypeOf aCntrl Is Panel Then
                If PageHasValues(aCntrl) = True Then
                    Return True
                End If
            ElseIf TypeOf aCntrl Is swRadioButton Then
                Dim aControl As swRadioButton = aCntrl
                If aControl.ZColumnName <> "" Then
                    ' There is no error handling here, so a missing table, an empty view or an
                    ' unknown column throws out to the caller of CheckPagesForValues.
                    If Me.myDataset.Tables(Me.myTableName).DefaultView(0)(aControl.ZColumnName) IsNot DBNull.Value Then
                        If Me.myDataset.Tables(Me.myTableName).DefaultView(0)(aControl.ZColumnName).ToString <> "" Then
                            Return True
                        End If
                    End If
                End If
            ElseIf TypeOf aCntrl Is swCheckBox Then
                Dim aControl As swCheckBox = aCntrl
                If aControl.ZColumnName <> "" Then
                    If Me.myDataset.Tables(Me.myTableName).DefaultView(0)(aControl.ZColumnName) IsNot DBNull.Value Then
                        If Me.myDataset.Tables(Me.myTableName).DefaultView(0)(aControl.ZColumnName).ToString <> "" Then
                            Return True
                        End If
                    End If
                End If
            ElseIf TypeOf aCntrl Is swTextBox Then
                Dim aControl As swTextBox = aCntrl
                If aControl.ZColumnName <> "" Then
                    If Me.myDataset.Tables(Me.myTableName).DefaultView(0)(aControl.ZColumnName) IsNot DBNull.Value Then
                        If Me.myDataset.Tables(Me.myTableName).DefaultView(0)(aControl.ZColumnName).ToString <> "" Then
                            Return True
                        End If
                    End If
                End If
            End If
        Next

        Return False

    End Function


End Class
