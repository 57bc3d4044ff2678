Imports System.Drawing
Imports System.ComponentModel

Imports System.Windows.Forms

Imports melralin.solutions.globals


''' <summary>
''' Radio button that writes ZSaveValue to its bound column when checked, colours itself when
''' checked, and offers Erase on its context menu to clear the column.
''' </summary>
Public Class swRadioButton
    Inherits System.Windows.Forms.RadioButton

    'data object properties
    Public fntName As String
    Public strDatabaseValue, strColumnName, strTableName, strSaveValue As String
    Public intControlId, intFamilty As Integer
    Public bIsKey As Boolean
    Public myDataset As DataSet = New DataSet
    ''' <summary>
    ''' Must be set to True only after the bound values are loaded; see CheckedChanged.
    ''' </summary>
    Public bInitialized As Boolean = False
    ''' <summary>
    ''' 0 leaves the colour unchanged; 1, 2 and 3 select gCheckedColor1, gCheckedColor2 and
    ''' gCheckedColor3. Any other value behaves like 0 when checked.
    ''' </summary>
    Public ChangeColorWhenChecked As Integer = 0
    Private _MyContextMenu As New ContextMenu
    Public bDoNotIncludeAsScreenData As Boolean = False

    'designer property
    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
        (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ZDatabaseValue() As String
        Get

            Return strDatabaseValue


        End Get

        Set(ByVal value As String)

            strDatabaseValue = value

        End Set

    End Property


    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZColumnName() As String
        Get

            Return strColumnName


        End Get

        Set(ByVal value As String)

            strColumnName = value

        End Set

    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZTableName() As String
        Get

            Return strTableName


        End Get

        Set(ByVal value As String)

            strTableName = value

        End Set

    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZSaveValue() As String
        Get

            Return strSaveValue


        End Get

        Set(ByVal value As String)

            strSaveValue = value

        End Set

    End Property


    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
        (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZControlId() As Integer
        Get

            Return intControlId


        End Get

        Set(ByVal value As Integer)

            intControlId = value

        End Set

    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
        (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ZCheckedColor() As Integer
        Get

            Return ChangeColorWhenChecked


        End Get

        Set(ByVal value As Integer)

            ChangeColorWhenChecked = value

        End Set

    End Property


    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ZIsKey() As Boolean
        Get

            Return bIsKey


        End Get

        Set(ByVal value As Boolean)

            bIsKey = value

        End Set

    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ZFamily() As Integer
        Get

            Return intFamilty


        End Get

        Set(ByVal value As Integer)

            intFamilty = value

        End Set

    End Property

    ''' <summary>
    ''' Hidden, so the designer does not write out this menu; the constructor builds it.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property ZMyContextMenu() As ContextMenu
        Get
            Return _MyContextMenu
        End Get
        Set(ByVal Value As ContextMenu)
            _MyContextMenu = Value
        End Set
    End Property

#Region " Form Designer control "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'Setting the Style directly forces Paint to be called

        Me.SetStyle(ControlStyles.SupportsTransparentBackColor Or _
                    ControlStyles.UserPaint, True)

        Me.BackColor = Color.Transparent
        ' The Erase item unchecks the option and clears its column; see EraseValue.
        ZMyContextMenu.MenuItems.Add("Erase", New System.EventHandler(AddressOf EraseValue))
        Me.ContextMenu = ZMyContextMenu
        ' Kiosk mode replaces the transparent look with a flat, button-style control.
        If gRunAsKiosk Then
            Me.BackColor = Color.WhiteSmoke
            Me.FlatStyle = Windows.Forms.FlatStyle.Flat
            Me.Appearance = Windows.Forms.Appearance.Button

        End If

    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub swRadioButton_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter

        Me.Font = New Font(Me.Font, FontStyle.Underline)

    End Sub

    Private Sub swRadioButton_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave

        ' Leaving resets the style to Regular, which also removes any bold or italic the font had
        ' before.
        Me.Font = New Font(Me.Font, FontStyle.Regular)

    End Sub

    Private Sub swRadioButton_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Enter

        ' Records this control as the last one to get focus.
        gLastControl = Me

    End Sub


    Private Sub swRadioButton_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.CheckedChanged
        'Manage default highlighting

        If Not bInitialized Then
            If Me.Checked Then
                If ChangeColorWhenChecked = 1 Then
                    Me.BackColor = gCheckedColor1

                ElseIf ChangeColorWhenChecked = 2 Then
                    Me.BackColor = gCheckedColor2

                ElseIf ChangeColorWhenChecked = 3 Then
                    Me.BackColor = gCheckedColor3

                End If 'checked behavior
            End If
        End If 'not bInitialized

        ' Before bInitialized is set, a change of Checked only colours the control and never
        ' writes to the dataset, so values set while the form loads are not written back as edits.
        If bInitialized Then
            If Me.Checked Then

                'SAve binding TO DATaset
                ZDatabaseValue = ZSaveValue

                If ChangeColorWhenChecked = 1 Then
                    Me.BackColor = gCheckedColor1

                ElseIf ChangeColorWhenChecked = 2 Then
                    Me.BackColor = gCheckedColor2

                ElseIf ChangeColorWhenChecked = 3 Then
                    Me.BackColor = gCheckedColor3
                End If

                ' The first path always edits row 0 of the table's default view. The binding
                ' manager path edits the current row instead, and runs only when the first path
                ' throws, for example when the table is not in myDataset or the view has no rows.
                If ZTableName <> "" Then
                    Try
                        'VIEW WAY
                        Dim MyTable As DataTable = myDataset.Tables(ZTableName)
                        Dim MyView As DataView = MyTable.DefaultView

                        'get current record.  
                        Dim MyRowView As DataRowView = MyView(0)

                        MyRowView(ZColumnName) = ZSaveValue

                        MyRowView.EndEdit()
                    Catch ex As Exception

                        'bm way
                        ' Where this fails too (no such table, no row or no such column), nothing
                        ' is written, as in ClearValueFromDataset.
                        Try
                            Dim cm As BindingManagerBase = Me.BindingContext(myDataset, ZTableName)
                            Dim MyRow As DataRow = CType(cm.Current, DataRowView).Row

                            MyRow(ZColumnName) = ZSaveValue
                            MyRow.EndEdit()
                        Catch
                        End Try

                    End Try
                End If

            Else
                'did they turn it off.  Can't if it is a radio button

                If ChangeColorWhenChecked > 0 Then

                    Me.BackColor = Color.Transparent

                    ' Kiosk mode uses WhiteSmoke as its resting colour rather than Transparent,
                    ' matching the constructor.
                    If gRunAsKiosk Then
                        Me.BackColor = Color.WhiteSmoke
                    End If

                End If

            End If 'checked behavior
        End If 'bInitialized

    End Sub 'checkedchange

    Sub ClearValueFromDataset()

        ' Clears the value this control holds before the bound row itself is cleared.
        ZDatabaseValue = Nothing

        Dim b As Binding

        ' Every failure here is swallowed, so a missing table or an empty view leaves the column
        ' as it was, with no error shown.
        Try
            ' Each binding manager is suspended and resumed before the row is edited.
            For Each b In DataBindings

                'bm way
                Dim bm As BindingManagerBase = b.BindingManagerBase
                bm.SuspendBinding()
                bm.ResumeBinding()

            Next

            'VIEW WAY
            Dim MyCurrencyTable As DataTable = myDataset.Tables(ZTableName)
            Dim MyCurrencyView As DataView = MyCurrencyTable.DefaultView

            'get current record.  
            Dim MyRowView As DataRowView = MyCurrencyView(0)


            MyRowView.EndEdit()

            MyRowView(ZColumnName) = System.DBNull.Value
            MyRowView.EndEdit()

        Catch ex As Exception

        End Try

    End Sub

    Sub EraseValue(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Unchecking never writes to the dataset, so the column is cleared explicitly afterwards.
        Me.Checked = False

        ClearValueFromDataset()

    End Sub

    Private Sub swRadioButton_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp

        If ZMyContextMenu.MenuItems.Count = 0 Then
            Dim mousePoint As New Point(e.X, e.Y)
            Dim screenPoint As Point = Me.PointToScreen(mousePoint)
            Dim clientPoint As Point = Me.PointToClient(screenPoint)

            ZMyContextMenu.Show(Me, clientPoint)

        End If

    End Sub

    Public Sub LanguageTranslation(ByVal languageId As Integer)

        'change the language of this control to campuses selected language

        'save the current text so we can reload if need be, unless a save value is already set
        If strSaveValue = "" Then strSaveValue = Me.Text

        Dim ptranslation As String = swglobals.GetControlLanguageTranslation(languageId, intControlId)

        ' An empty translation keeps the caption already shown.
        If ptranslation <> "" Then
            Me.Text = ptranslation
        End If

        'if no transaction then leave alone

    End Sub ' language translation


End Class


''' <summary>
''' Rich text box that carries its table, column, control ID and key flag for screen data, and
''' records itself as the last focused control.
''' </summary>
Public Class swRichTextBox
    Inherits System.Windows.Forms.RichTextBox

    Public strColumnName, strTableName As String
    Public intControlId As Integer
    Public bIsKey As Boolean

    'designer property
    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZColumnName() As String
        Get

            Return strColumnName


        End Get

        Set(ByVal value As String)

            strColumnName = value

        End Set

    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZTableName() As String
        Get

            Return strTableName


        End Get

        Set(ByVal value As String)

            strTableName = value

        End Set

    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
        (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZControlId() As Integer
        Get

            Return intControlId


        End Get

        Set(ByVal value As Integer)

            intControlId = value

        End Set

    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZIsKey() As Boolean
        Get

            Return bIsKey


        End Get

        Set(ByVal value As Boolean)

            bIsKey = value

        End Set

    End Property


    Private Sub swRichTextBox_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Enter

        gLastControl = Me

    End Sub


End Class

''' <summary>
''' Date picker bound to a nullable date column. DTFormatter and DTParser handle the binding's
''' Format and Parse conversions, and an empty value is shown as "No Value".
''' </summary>
Public Class swDateTimePicker
    Inherits System.Windows.Forms.DateTimePicker

    Public strColumnName As String
    Public strTableName As String
    Public intControlId As Integer
    Public bIsKey As Boolean
    Public OriginalFormat As DateTimePickerFormat
    Dim bSkipCheckboxSetting As Boolean = False
    Public bStayFalse As Boolean = False

    Public bSkipValueChangedFormating As Boolean = False

    Public bInitializing As Boolean = True

    'designer property
    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Property ZColumnName() As String
        Get
            Return strColumnName
        End Get
        Set(ByVal Value As String)
            strColumnName = Value
        End Set
    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZTableName() As String
        Get

            Return strTableName


        End Get

        Set(ByVal value As String)

            strTableName = value

        End Set

    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
        (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZControlId() As Integer
        Get

            Return intControlId


        End Get

        Set(ByVal value As Integer)

            intControlId = value

        End Set

    End Property

    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
    (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZIsKey() As Boolean
        Get

            Return bIsKey


        End Get

        Set(ByVal value As Boolean)

            bIsKey = value

        End Set

    End Property


#Region " Form Designer control "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        '1/1/1800
        Me.MinDate = New Date(1800, 1, 1)

        ' Saved here because ValueChanged switches to a custom format for empty dates and must be
        ' able to switch back.
        OriginalFormat = Me.Format

        ' A new picker starts empty until a bound value arrives.
        Me.Checked = False

    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

#Region " New Custom styff"

    Sub DTFormatter _
        (ByVal sender As Object, _
         ByVal e As ConvertEventArgs)

        ' Set the Value property of ConvertEventArgs to the date.
        If Not e.DesiredType Is GetType(Date) Then
            Exit Sub
        End If

        ' DateTimePicker cannot hold DBNull, so a null column is shown as 1/1/1800, the same date
        ' set as MinDate in the constructor, and that date then means "no value" throughout this
        ' class.
        If e.Value.GetType Is GetType(System.DBNull) Then

            e.Value = CDate("1/1/1800")

            ' While the form is still loading, bStayFalse makes the next ValueChanged show "No
            ' Value" even if Checked has since become True.
            If bInitializing Then
                bStayFalse = True
            End If

            ' Passing through True makes sure Checked really changes even when it was already
            ' False; the sequence always ends unchecked. This step is skipped while ValueChanged
            ' is restoring a real date.
            If Not bSkipCheckboxSetting Then
                Me.Checked = False
                Me.Checked = True

                Me.Checked = False

            End If

        Else

            ' A bound real date ends checked; a bound 1/1/1800 ends unchecked, the same as DBNull.
            If e.Value = "1/1/1800" Then
                Me.Checked = False
                Me.Checked = True

                Me.Checked = False
            Else
                Me.Checked = False
                Me.Checked = True

                Me.Checked = False

                Me.Checked = True

            End If

        End If

    End Sub 'end display formatter

    Sub DTParser _
           (ByVal sender As Object, _
            ByVal e As ConvertEventArgs)

        If e.DesiredType IsNot GetType(DateTime) Then
            Return
        End If

        If e.Value.GetType IsNot GetType(DateTime) Then
            Return
        End If

        Dim m_InDate As String = CType(e.Value, String)
        ' An unchecked picker always writes DBNull, whatever date it shows, so clearing the check
        ' box is how a user empties the column.
        If (m_InDate.Equals("1/1/1800") Or (Me.Checked = False)) Then
            e.Value = DBNull.Value
        End If

    End Sub

    Private Sub swDateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ValueChanged

        ' This handler sets Value and Checked itself, which can raise ValueChanged again; the flag
        ' stops that re-entry.
        If bSkipValueChangedFormating Then
            Exit Sub
        End If

        ' The empty display keeps the sentinel date but shows the text "No Value" through a custom
        ' format. bStayFalse is used only once and is reset here.
        If Not Me.Checked Or bStayFalse Then

            bSkipValueChangedFormating = True

            bStayFalse = False

            Me.Value = "1/1/1800"
            Me.Format = DateTimePickerFormat.Custom
            Me.CustomFormat = "No Value"
            Me.Checked = True
            'force Bindingmanagerobject, if listed
            Me.Checked = False
            Me.Checked = True
            Me.Checked = False

            ' Cleared only after the Checked changes above, so none of them runs this branch
            ' again.
            bSkipValueChangedFormating = False

        Else

            ' Stops DTFormatter from unchecking the box while the format and date are restored.
            bSkipCheckboxSetting = True

            ' OriginalFormat was captured in the constructor, before any "No Value" custom format
            ' was applied.
            Me.Format = OriginalFormat

            'if Me.value = January 1, 1800 then change to todays date

            If Me.Value = "1/1/1800" Then
                Me.Value = Date.Today
            End If

            bSkipCheckboxSetting = False

        End If

    End Sub

    ' Mono raises no ValueChanged when the user ticks the check box, so the rules run here too.
    Private Sub swDateTimePicker_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        If Me.ShowCheckBox Then RunValueChanged()
    End Sub

    ''' <summary>
    ''' Applies the display rules on request, without needing a real change of value.
    ''' </summary>
    Public Sub RunValueChanged()
        swDateTimePicker_ValueChanged(Me, System.EventArgs.Empty)
    End Sub

#End Region

End Class


Public Class swButton : Inherits System.Windows.Forms.Button

    Public intControlId As Integer

#Region " Form Designer control "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Kiosk mode gives buttons the same WhiteSmoke background as the kiosk radio buttons.
        If gRunAsKiosk Then
            Me.BackColor = Color.WhiteSmoke
        End If

    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub


#End Region

    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
        (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZControlId() As Integer
        Get

            Return intControlId


        End Get

        Set(ByVal value As Integer)

            intControlId = value

        End Set

    End Property

    Public Sub LanguageTranslation(ByVal languageId As Integer)

        'change the language of this control to campuses selected language

        'if no transaction then leave alone
        Dim ptranslation As String = swglobals.GetControlLanguageTranslation(languageId, intControlId)

        If ptranslation <> "" Then
            Me.Text = ptranslation
        End If


    End Sub ' language translation


End Class


Public Class swButtonClose
    Inherits System.Windows.Forms.Button

#Region " Form Designer control "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'default to system style
        Me.FlatStyle = Windows.Forms.FlatStyle.System
        ' The ampersand makes C the access key, so Alt+C presses the button.
        Me.Text = "&Close"
        Me.TextAlign = ContentAlignment.BottomCenter


    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The size used when none is set, for example when the button is first dropped onto a form: 64
    ''' by 64 pixels.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            Return New Size(64, 64)
        End Get
    End Property

End Class
Public Class swButtonSave
    Inherits System.Windows.Forms.Button
    Implements SaveFormEvents.ISaveForm


#Region " Form Designer control "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        'default to system style
        Me.FlatStyle = Windows.Forms.FlatStyle.System
        ' The ampersand makes S the access key, so Alt+S presses the button.
        Me.Text = "&Save"

    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

#End Region


    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            Return New Size(64, 64)
        End Get
    End Property


    ' ''new save events
    Public Event SaveForm As SaveFormEvents.ISaveForm.SaveFormEventHandler Implements SaveFormEvents.ISaveForm.SaveForm

    ''' <summary>
    ''' A click raises SaveForm after the usual Click.
    ''' </summary>
    Protected Overrides Sub OnClick(ByVal e As System.EventArgs)
        MyBase.OnClick(e)
        RaiseEvent SaveForm()
    End Sub


End Class 'save button

Public Class swButtonGeneric : Inherits System.Windows.Forms.Button

    Public intControlId As Integer

#Region " Form Designer control "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.FlatStyle = Windows.Forms.FlatStyle.Popup

    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

#End Region


    <System.ComponentModel.DesignerSerializationVisibilityAttribute _
        (System.ComponentModel.DesignerSerializationVisibility.Visible)> _
        Public Property ZControlId() As Integer
        Get

            Return intControlId


        End Get


        Set(ByVal value As Integer)

            intControlId = value
        End Set

    End Property

    Protected Overrides ReadOnly Property DefaultSize() As System.Drawing.Size
        Get
            Return New Size(64, 64)
        End Get
    End Property


    Public Sub LanguageTranslation(ByVal languageId As Integer)

        'change the language of this control to campuses selected language
        Try
            'if no transaction then leave alone
            Dim ptranslation As String = swglobals.GetControlLanguageTranslation(languageId, intControlId)
            If ptranslation <> "" Then
                Me.Text = ptranslation
            End If

        Catch ex As Exception

            ' A failed lookup shows the control ID and then the full exception, and the caption
            ' stays unchanged; nothing is rethrown.
            MessageBox.Show("Kiosk Translations Failed. Control ID " + intControlId.ToString() + ". Please contact customer service for help.")
            MessageBox.Show(ex.ToString())

        End Try

    End Sub ' language translation


End Class
