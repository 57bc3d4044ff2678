' Radio button bound by hand to one column of the first row in the ZTableName table of myDataset.
' Once bInitialized is true, checking it copies ZSaveValue into ZDatabaseValue and into that row,
' and the Erase menu item unchecks it and sets the column to DBNull. Before that, checking only
' recolors it. ChangeColorWhenChecked picks one of three global checked colors, and kiosk mode
' swaps transparency for a flat button look. Callers set myDataset, the table and the column
' before turning bInitialized on.
Imports System.ComponentModel
Imports melralin.solutions.globals.swglobals

Public Class swRadioButton

    Public fntName As String
    Public strDatabaseValue As String
    Public strColumnName As String
    Public strTableName As String
    Public strSaveValue As String
    Public intControlId As Integer
    Public bIsKey As Boolean
    Public intFamilty As Integer
    ''' <summary>
    ''' Starts empty, so the table lookup finds nothing and every dataset write is silently dropped
    ''' until a populated DataSet is assigned.
    ''' </summary>
    Public myDataset As New DataSet
    Public bInitialized As Boolean = False
    ''' <summary>
    ''' The values 1, 2 and 3 select gCheckedColor1 to gCheckedColor3; any value above 0 also
    ''' restores the plain color when the button is unchecked.
    ''' </summary>
    Public ChangeColorWhenChecked As Integer = 0

    Private _MyContextMenu As New ContextMenu

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' A Transparent BackColor is accepted only when SupportsTransparentBackColor is set, so
        ' this call must come before the next line.
        SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.UserPaint, True)
        Me.BackColor = Color.Transparent

        ' Add any initialization after the InitializeComponent() call

        ' Create menu to add to controls context menu
        ZMyContextMenu.MenuItems.Add("Erase", New EventHandler(AddressOf EraseValue))


        ' Pass menu to context menu.
        Me.ContextMenu = ZMyContextMenu


        ' If we are running in kiosk mode, change the color to something generic
        If gRunAsKiosk Then
            ' Kiosk mode replaces the transparent background and draws the radio as a flat push
            ' button.
            Me.BackColor = Color.WhiteSmoke
            Me.FlatStyle = FlatStyle.Flat
            Me.Appearance = Windows.Forms.Appearance.Button
        End If

    End Sub

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZDatabaseValue() As String
        Get
            Return strDatabaseValue
        End Get
        Set(ByVal Value As String)
            strDatabaseValue = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZColumnName() As String
        Get
            Return strColumnName
        End Get
        Set(ByVal Value As String)
            strColumnName = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZTableName() As String
        Get
            Return strTableName
        End Get
        Set(ByVal Value As String)
            strTableName = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZSaveValue() As String
        Get
            Return strSaveValue
        End Get
        Set(ByVal Value As String)
            strSaveValue = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZControlId() As Integer
        Get
            Return intControlId
        End Get
        Set(ByVal Value As Integer)
            intControlId = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZCheckedColor() As Integer
        Get
            Return ChangeColorWhenChecked
        End Get
        Set(ByVal Value As Integer)
            ChangeColorWhenChecked = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZIsKey() As Boolean
        Get
            Return bIsKey
        End Get
        Set(ByVal Value As Boolean)
            bIsKey = Value
        End Set
    End Property
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZFamily() As Integer
        Get
            Return intFamilty
        End Get
        Set(ByVal Value As Integer)
            intFamilty = Value
        End Set
    End Property


    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property ZMyContextMenu() As ContextMenu
        Get
            Return _MyContextMenu
        End Get
        Set(ByVal Value As ContextMenu)
            _MyContextMenu = Value
        End Set
    End Property


    Private Sub swRadioButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter
        Me.Font = New Font(Me.Font, FontStyle.Underline)
    End Sub

    Private Sub swRadioButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        ' The font is rebuilt from the current one, so Regular here also drops any bold or italic
        ' set elsewhere.
        Me.Font = New Font(Me.Font, FontStyle.Regular)
    End Sub

    Private Sub swRadioButton_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        ' Focus records this control in the shared gLastControl, as swRichTextBox does.
        gLastControl = Me
    End Sub

    ''' <summary>
    ''' Raised both when this button becomes checked and when checking a sibling clears it, so
    ''' either branch below can run for one change in a group.
    ''' </summary>
    Private Sub swRadioButton_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.CheckedChanged
        ' if we are still loading then change the color based on what the control was previously
        If Me.bInitialized = False Then
            ' During loading only the color changes; ZDatabaseValue and the row are left
            ' untouched.
            If Me.Checked = True Then
                If Me.ChangeColorWhenChecked = 1 Then Me.BackColor = gCheckedColor1
                If Me.ChangeColorWhenChecked = 2 Then Me.BackColor = gCheckedColor2
                If Me.ChangeColorWhenChecked = 3 Then Me.BackColor = gCheckedColor3
            End If
        End If
        ' if we are done loading and a user is interactively changing things then change the color based on the setting for the control
        If Me.bInitialized = True Then
            If Me.Checked = True Then

                ' set the dataset values
                Me.ZDatabaseValue = Me.ZSaveValue


                ' if the settings dictate it change the color of the control to a "checked color"
                If Me.ChangeColorWhenChecked = 1 Then Me.BackColor = gCheckedColor1
                If Me.ChangeColorWhenChecked = 2 Then Me.BackColor = gCheckedColor2
                If Me.ChangeColorWhenChecked = 3 Then Me.BackColor = gCheckedColor3
                Try
                    ' Always edits row 0 of DefaultView. A missing table, an empty view or an
                    ' unknown column throws and is swallowed after ZDatabaseValue and the color
                    ' have already changed.
                    Dim myTable As DataTable = Me.myDataset.Tables(Me.ZTableName)
                    Dim myView As DataView = myTable.DefaultView
                    Dim theRow As DataRowView = myView.Item(0)
                    theRow.Item(Me.ZColumnName) = Me.ZSaveValue
                    theRow.EndEdit()
                Catch ex As Exception

                End Try
            Else
                ' if we are changing colors on these control then set the color back to transparent
                If ChangeColorWhenChecked > 0 Then
                    ' Kiosk mode falls back to WhiteSmoke to match the constructor's background.
                    Me.BackColor = Color.Transparent
                    If gRunAsKiosk Then
                        Me.BackColor = Color.WhiteSmoke
                    End If
                End If
            End If
        End If
    End Sub

    Sub ClearValueFromDataset()
        Dim myTable As DataTable
        Dim myView As DataView
        Dim theRow As DataRowView
        Dim myBinding As Binding
        ' Cleared first, so it stays empty even when the row update below fails.
        Me.ZDatabaseValue = Nothing
        Try
            For Each myBinding In Me.DataBindings
                myBinding.BindingManagerBase.SuspendBinding()
                myBinding.BindingManagerBase.ResumeBinding()
            Next
            myTable = Me.myDataset.Tables(Me.ZTableName)
            myView = myTable.DefaultView
            theRow = myView.Item(0)
            ' EndEdit before and after the write commits any pending edit on the row first, then
            ' the DBNull value itself.
            theRow.EndEdit()
            theRow.Item(Me.ZColumnName) = DBNull.Value
            theRow.EndEdit()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' The signature matches the EventHandler the Erase menu item needs. Unchecking first raises
    ''' CheckedChanged, which in the initialized state only resets the color, before the column is
    ''' cleared.
    ''' </summary>
    Public Sub EraseValue(ByVal Sender As Object, ByVal e As EventArgs)
        Me.Checked = False
        Call ClearValueFromDataset()
    End Sub

    Private Sub swRadioButton_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp

        ' Runs for any mouse button, but the manual display happens only when ZMyContextMenu holds
        ' no items, and the constructor adds Erase to it.
        If ZMyContextMenu.MenuItems.Count = 0 Then

            ' Get clicked postion on Root Control
            Dim clickedPosition As Point = New Point(e.X, e.Y)

            ' Convert the click point from the Root Container into ClickedControl (child)
            Dim clickedPositionAsScreenCoordinates As Point = Me.PointToScreen(clickedPosition)
            ' Converting to screen coordinates and back through the same control returns e.X and
            ' e.Y unchanged.
            Dim clickedPositionAsClientCoordinates As Point = Me.PointToClient(clickedPositionAsScreenCoordinates)

            ' Display the ContextMenu to the user
            ZMyContextMenu.Show(Me, clickedPositionAsClientCoordinates)
        End If
    End Sub


End Class
