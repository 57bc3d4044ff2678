' Extends the Windows Forms text box with input filtering, required-field checks, regex checks on
' leave, data-binding converters, a custom right-click menu and spell checking. Each text change
' runs through one handler that acts by validation mode. In the character modes it rejects text
' holding disallowed characters by restoring the last accepted text. In mask mode it keeps a
' fixed-length mask whose '_' slots are filled by typed characters. Key events record in keyType
' which kind of edit caused the next change, so KeyPress and KeyDown must run before the
' TextChanged they cause, and flags such as vexit, maskBool and firstTime mark the handler's own
' Text writes so the re-entrant TextChanged does no second pass. Shared routines walk a form's
' controls to run or suspend required checks, and globals connect the box to the phrase form, the
' substituter and the last-focused control.
Imports System.Text.RegularExpressions
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports Melralin.Solutions.swDBHelper
Imports System.IO
Imports C1.Win.C1SpellChecker
Imports C1.Win.C1SpellChecker.Util.Search

''' <summary>
''' Most behaviour is switched by properties set at design time: ZScreenPartId and
''' EnableSpellChecking choose the menu and tint, Z_Val_ValidationMode and Z_Val_MaskEdit choose the
''' filtering, and Z_Val_Required adds the required checks.
''' </summary>
Public Class swTextBox
    Inherits System.Windows.Forms.TextBox

#Region "Variables"

    ''' <summary>
    ''' The box's own right-click menu; it is emptied and refilled before every show, so items never
    ''' pile up.
    ''' </summary>
    Private MyContextMenu As New ContextMenuStrip
    ''' <summary>
    ''' Re-entrancy guard for the character-filtering modes: it is False while a check runs, so the
    ''' Text restore that check makes is not checked again. In mask mode it instead marks the first
    ''' change, after which it stays False.
    ''' </summary>
    Private firstTime As Boolean = True
    ''' <summary>
    ''' firstLoad, secondLoad and thirdLoad count the first two text changes. On the second one the
    ''' current text is copied into lastText before checking, and thirdLoad then stops the end of
    ''' the handler from copying it again.
    ''' </summary>
    Private firstLoad As Boolean = True
    Private secondLoad As Boolean = False
    Private thirdLoad As Boolean = False
    ''' <summary>
    ''' Last accepted text. The character modes restore it on rejection, and the mask Backspace pass
    ''' compares against it position by position.
    ''' </summary>
    Private lastText As String = ""
    ''' <summary>
    ''' Kind of edit behind the next text change: "BackSP" for Backspace or Delete, "Other" for any
    ''' other key press, and "Nothing" or Nothing for changes made by code or binding.
    ''' </summary>
    Private keyType As String
    ''' <summary>
    ''' Blank mask shown to the user, with '_' in each fillable slot and the mask's literals
    ''' elsewhere.
    ''' </summary>
    Private maskString As String
    ''' <summary>
    ''' Parallel to maskString: the character class (#, A, a, &amp;, $) at each slot, or the literal
    ''' itself.
    ''' </summary>
    Private maskValues As String
    ''' <summary>
    ''' Current accepted masked text; every rejected keystroke puts this back into Text.
    ''' </summary>
    Private maskText As String
    ''' <summary>
    ''' Set just before the mask code assigns Text, so the TextChanged raised by that assignment
    ''' returns at once and clears it.
    ''' </summary>
    Private maskBool As Boolean = False
    ''' <summary>
    ''' Result of the character-class test for the mask slot being filled; it is reset after a
    ''' successful fill.
    ''' </summary>
    Private validCharBool As Boolean = False
    ''' <summary>
    ''' 0 while required checks are active; cancelrequiredFieldsCheck sets it to 1, and it goes back
    ''' to 0 when the host form loads.
    ''' </summary>
    Private isRequired As Byte = 0
    ''' <summary>
    ''' Set by the Backspace branch before it writes Text, so the re-entrant TextChanged exits once
    ''' and clears it.
    ''' </summary>
    Private vexit As Boolean = False

    ''' <summary>
    ''' FindForm returns Nothing here because the box has no parent yet. The field is reassigned
    ''' when the handle is created, which also attaches the Load handler.
    ''' </summary>
    Private WithEvents miForm As Form = Me.FindForm()

    ''' <summary>
    ''' Upper-case letters accepted by the A, &amp; and $ mask classes and by Letters mode,
    ''' including accented vowels, Ñ and Ü; the lower-case classes use its ToLower form.
    ''' </summary>
    Dim LETTERS As String = "AÁBCDEÉFGHIÍJKLMNÑOÓPQRSTUÚÜVWXYZ"
    ''' <summary>
    ''' Digits accepted by the # and $ mask classes and, together with '.' and ',', by Numbers mode.
    ''' </summary>
    Dim NUMBERS As String = "1234567890"

    ''' <summary>
    ''' Patterns chosen by Z_Val_RegExPattern in the Leave check. EMAIL is anchored at both ends.
    ''' Its last part is two to four letters, or one to three digits with an optional closing
    ''' bracket for the bracketed numeric form.
    ''' </summary>
    Dim EMAIL As String = "^([\w-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$"
    ''' <summary>
    ''' IP is anchored at both ends, so each of its four numbers is 0 to 255. DATEC and ZIP have no ^
    ''' or $, so they match anywhere inside the text. The trailing (?x) turns on
    ''' IgnorePatternWhitespace, so the final space in IP is not matched.
    ''' </summary>
    Dim IP As String = "^(?<First>[01]?\d\d?|2[0-4]\d|25[0-5])\." & "(?<Second>[01]?\d\d?|2[0-4]\d|25[0-5])\." & "(?<Third>[01]?\d\d?|2[0-4]\d|25[0-5])\." & "(?<Fourth>[01]?\d\d?|2[0-4]\d|25[0-5])$(?x) "
    ''' <summary>
    ''' Anchored only at the start, so it needs a protocol, '://', a host, an optional :port and
    ''' then a '/'; anything may follow that slash.
    ''' </summary>
    Dim URL As String = "^(?<proto>\w+)://[^/]+?(?<port>:\d+)?/"
    ''' <summary>
    ''' One or two digits, slash, one or two digits, slash, then four or two digits; the pattern
    ''' only counts digits.
    ''' </summary>
    Dim DATEC As String = "(?<Month>\d{1,2})/(?<Day>\d{1,2})/(?<Year>(?:\d{4}|\d{2}))(?x)"
    ''' <summary>
    ''' Five digits, a hyphen and four digits. The hyphenated part is required, so five digits alone
    ''' do not match.
    ''' </summary>
    Dim ZIP As String = "(?<Zip>\d{5})-(?<Sub>\d{4})(?x)"

    ''' <summary>
    ''' Set when the spell checker built its own menu for this right-click, so MouseUp skips the
    ''' box's menu once and clears the flag.
    ''' </summary>
    Private usingSpellcheckerContextMenu As Boolean = False
    ''' <summary>
    ''' Lines of the user dictionary file, refilled on each dictionary change.
    ''' </summary>
    Private dictionaryList As New ArrayList
#End Region

#Region "Strings"
    ''' <summary>
    ''' Binding metadata. Most Z* properties below just read and write these fields; ZScreenPartId
    ''' also tints the box and starts spell checking.
    ''' </summary>
    Public strColumnName As String = ""
    Public strTableName As String
    Public intControlId As Integer
    Public sDataType As String
    Public bIsKey As Boolean
    Public intScreenPartId As Integer
    Public bNotesMiscKey As Boolean
    ''' <summary>
    ''' When True, the box makes itself the target of the shared phrase form on Enter and whenever
    ''' its screen-part menu is built.
    ''' </summary>
    Public bSetWorxPhraseSender As Boolean = True
    ''' <summary>
    ''' When not empty, entering the box opens the substituter for the tag ##name## instead of the
    ''' usual Enter handling.
    ''' </summary>
    Public sSubstituterTagName As String = ""
    ''' <summary>
    ''' Spell checking without the phrase items. It still sends right-clicks down the screen-part
    ''' menu path, but it leaves out the phrase and notes entries and the tint.
    ''' </summary>
    Public bEnableSpellChecking As Boolean = False
#End Region

#Region "Boolean"

#End Region

#Region "Integer"

#End Region

#Region "Enums"
    ''' <summary>
    ''' Pattern choice for RegularExpression mode, mapped to the constants above in the Leave
    ''' handler; Custom uses Z_Val_ValidText as the pattern.
    ''' </summary>
    Public Enum RegularExpressionModes
        Custom
        Email
        Url
        IP
        Dates
        Zip
    End Enum
    ''' <summary>
    ''' Selects the branch of the TextChanged handler. RegularExpression is checked only on Leave,
    ''' and None does no filtering.
    ''' </summary>
    Public Enum ValidationModes
        None
        ValidCharacters
        InvalidCharacters
        Letters
        Numbers
        MaskEdit
        RegularExpression
    End Enum
#End Region

    ''' <summary>
    ''' Field initializers, including the spell checker's, run before this body, so the spell
    ''' checker is ready here. Without a regional flag, the spell checker keeps its default main
    ''' dictionary.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The box's own menu replaces the stock text box menu; its items are rebuilt on each
        ' right-click.
        Me.ContextMenuStrip = MyContextMenu
        ' Set, even to Nothing, so Mono shows no TextBox menu of its own before this one.
        Me.ContextMenu = Nothing
        If intScreenPartId <> 0 Then Me.BackColor = Color.PapayaWhip
        ' Canadian settings win over Australian ones when both flags are set, because the Canadian
        ' test comes first.
        If globals.swglobals.gEnableCanadianSettings Then
            spellchecker.MainDictionary.FileName = Application.StartupPath & "\C1Spell_en-CA.dct"
        ElseIf globals.swglobals.gEnableAustralianSettings Then
            spellchecker.MainDictionary.FileName = Application.StartupPath & "\C1Spell_en-AU.dct"
        End If

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Visible serialization makes the designer write these values into the form's code.
    ''' </summary>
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
    Public Property ZDataType() As String
        Get
            Return sDataType
        End Get
        Set(ByVal Value As String)
            sDataType = Value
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
    Public Property ZIsKey() As Boolean
        Get
            Return bIsKey
        End Get
        Set(ByVal Value As Boolean)
            bIsKey = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZNotesMiscKey() As Boolean
        Get
            Return bNotesMiscKey
        End Get
        Set(ByVal Value As Boolean)
            bNotesMiscKey = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property EnableSpellChecking() As Boolean
        Get
            Return bEnableSpellChecking
        End Get
        Set(ByVal Value As Boolean)
            bEnableSpellChecking = Value
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> _
    Public Property ZScreenPartId() As Integer
        Get
            Return intScreenPartId
        End Get
        Set(ByVal Value As Integer)
            intScreenPartId = Value
            ' A non-zero id or the spell flag turns the box into a screen-part box. The tint is
            ' skipped when the spell flag is set directly, and active checking starts only when
            ' the global spell option is on. Setting the id back to 0 undoes neither.
            If Value <> 0 Or bEnableSpellChecking Then
                If bEnableSpellChecking = False Then Me.BackColor = Color.PapayaWhip
                If globals.swglobals.gEnableSpellchecking Then
                    spellchecker.SetActiveSpellChecking(Me, True)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Binding Format handler: it turns an Integer from the source into display text and DBNull
    ''' into an empty string. Other target types are left as they are.
    ''' </summary>
    Public Sub IntToString(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If Not (cevent.DesiredType Is GetType(String)) Then
        Else
            If cevent.Value Is DBNull.Value Then
                cevent.Value = ""
            Else
                cevent.Value = CType(cevent.Value, Integer).ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Binding Parse handler. Is binds tighter than Not, so the value is left alone only when the
    ''' target is not Integer and the text is not empty; empty text becomes DBNull for any target.
    ''' For example, "42" becomes 42, and Integer.Parse throws on text such as "4x".
    ''' </summary>
    Public Sub StringToInt(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If Not cevent.DesiredType Is GetType(Integer) And cevent.Value.ToString <> "" Then
        Else
            If cevent.Value.ToString <> "" Then
                cevent.Value = Integer.Parse(cevent.Value.ToString)
            Else
                cevent.Value = DBNull.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as IntToString, for Long values.
    ''' </summary>
    Public Sub BigIntToString(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If Not (cevent.DesiredType Is GetType(String)) Then
        Else
            If cevent.Value Is DBNull.Value Then
                cevent.Value = ""
            Else
                cevent.Value = CType(cevent.Value, Long).ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as StringToInt but parses to Long, so values past the Integer range, such as
    ''' "3000000000", are accepted.
    ''' </summary>
    Public Sub StringToBigInt(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If Not cevent.DesiredType Is GetType(Long) And cevent.Value.ToString <> "" Then
        Else
            If cevent.Value.ToString <> "" Then
                cevent.Value = Long.Parse(cevent.Value.ToString)
            Else
                cevent.Value = DBNull.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Dates are shown in the current culture's short date pattern ("d"), so the text follows the
    ''' user's regional settings.
    ''' </summary>
    Public Sub DateToString(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If Not (cevent.DesiredType Is GetType(String)) Then
        Else
            If cevent.Value Is DBNull.Value Then
                cevent.Value = ""
            Else
                cevent.Value = CType(cevent.Value, Date).ToString("d")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Here Not covers only the type test, so nothing happens unless the target is Date. Empty text
    ''' and the two blank date masks become DBNull. Any other text goes to Date.Parse under the
    ''' current culture, which throws if it cannot read it.
    ''' </summary>
    Public Sub StringToDate(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If Not cevent.DesiredType Is GetType(Date) Then
        Else
            If cevent.Value.ToString.Trim = "" Or cevent.Value.ToString.Trim = "__/__/____" Or cevent.Value.ToString.Trim = "_/__/____" Then
                cevent.Value = DBNull.Value
            Else
                cevent.Value = Date.Parse(cevent.Value.ToString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Decimal display uses the default ToString, so the current culture's decimal separator
    ''' appears.
    ''' </summary>
    Public Sub DecimalToString(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If Not (cevent.DesiredType Is GetType(String)) Then
        Else
            If cevent.Value Is DBNull.Value Then
                cevent.Value = ""
            Else
                cevent.Value = CType(cevent.Value, Decimal).ToString

            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rules as StringToInt, parsing with Decimal.Parse under the current culture.
    ''' </summary>
    Public Sub StringToDecimal(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        If Not cevent.DesiredType Is GetType(Decimal) And cevent.Value.ToString <> "" Then
        Else
            If cevent.Value.ToString <> "" Then
                cevent.Value = Decimal.Parse(cevent.Value.ToString)
            Else
                cevent.Value = DBNull.Value
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only screen-part boxes react. The global option sends every double-click to the phrase form;
    ''' otherwise positive ids go to the notes handler and negative ids do nothing.
    ''' </summary>
    Private Sub swTextBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        If intScreenPartId <> 0 Then
            If globals.swglobals.gDisplayPhrasesOnDoubleClick = True Then
                swTextBox_Phrases(sender, e)
            ElseIf intScreenPartId > 0 Then
                swTextBox_Notes(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the spell checker's user dictionary into the custom_dictionary table, one statement
    ''' per line of the file, when spell checking is on globally.
    ''' </summary>
    Private Sub spellchecker_DictionaryChanged(sender As Object, e As System.EventArgs) Handles spellchecker.DictionaryChanged
        If globals.swglobals.gEnableSpellchecking Then
            ' The file is read in full and closed before any database work starts.
            Dim rWordsHold As StreamReader = My.Computer.FileSystem.OpenTextFileReader(spellchecker.UserDictionary.FileName)
            Dim intCounterI As Integer = 0

            ' Cleared first so that words from an earlier read do not remain.
            dictionaryList.Clear()
            While rWordsHold.Peek <> -1
                dictionaryList.Add(rWordsHold.ReadLine & vbNewLine)
                intCounterI += 1
            End While
            rWordsHold.Close()

            Dim decNextKey As Decimal = 0
            Dim strDictionarySyntax As String

            ' The upper bound is fixed from the line count when the loop starts, so reusing
            ' intCounterI as the loop variable still visits each line once: three lines give 0 to
            ' 2.
            For intCounterI = 0 To intCounterI - 1
                dictionaryList(intCounterI) = Replace(CStr(dictionaryList(intCounterI)), vbNewLine, "")
                ' Doubling single quotes keeps a word such as don't inside the SQL string literal.
                Dim strWord As String = Replace(CStr(dictionaryList(intCounterI)), "'", "''")

                ' The server-side "if not exists" inserts each word only once. The key is fetched
                ' from GetKey while the string is built, so it is requested for every word,
                ' whether or not that word is inserted.
                strDictionarySyntax = "if not exists(SELECT custom_id FROM custom_dictionary where word = '" & strWord & "') " & "BEGIN " _
                                      & "INSERT INTO custom_dictionary(custom_id, word) VALUES(" & globals.swglobals.GetKey("custom_dictionary", "custom_id").ToString & ", '" & strWord & "') " & "END "

                dbHelper.ExecuteNonQuery(globals.swglobals.gDBConnection1, CommandType.Text, strDictionarySyntax)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs when the spell checker builds its menu for this box. Screen-part boxes get the phrase,
    ''' notes and editing items appended after the spelling suggestions; boxes with only the spell
    ''' flag keep the spell checker's menu as it comes.
    ''' </summary>
    Private Sub SpellChecker_ContextMenuCreated(ByVal sender As System.Object, ByVal e As C1.Win.C1SpellChecker.ContextMenuEventArgs) Handles spellchecker.ContextMenuCreated
        If globals.swglobals.gEnableSpellchecking Then
            If intScreenPartId <> 0 Or bEnableSpellChecking Then

                If bEnableSpellChecking = False Then
                    e.Menu.Items.Add("-")
                    e.Menu.Items.Add("WorxPhrase", Nothing, AddressOf Me.swTextBox_Phrases)
                    ' The first two tests together mean a positive global notes key. The id must
                    ' also be positive, as in the double-click path.
                    If Not (globals.swglobals.gNotesMiscKey = 0) And globals.swglobals.gNotesMiscKey > 0 And intScreenPartId > 0 Then
                        e.Menu.Items.Add("Notes", Nothing, AddressOf Me.swTextBox_Notes)
                    End If
                    e.Menu.Items.Add("-")
                    e.Menu.Items.Add("Cut", Nothing, AddressOf Me.swTextBox_Cut)
                    e.Menu.Items.Add("Copy", Nothing, AddressOf Me.swTextBox_Copy)
                    e.Menu.Items.Add("Paste", Nothing, AddressOf Me.swTextBox_Paste)
                    e.Menu.Items.Add("Undo", Nothing, AddressOf Me.swTextBox_Undo)
                    e.Menu.Items.Add("Select All", Nothing, AddressOf Me.swTextBox_SelectAll)
                End If

                ' Tells the next MouseUp that a menu is already showing, so the box's own menu is
                ' not shown on top of it.
                usingSpellcheckerContextMenu = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Screen-part and spell-checked boxes get the screen-part menu unless the spell checker already
    ''' showed its menu. Other boxes get the editing-only menu.
    ''' </summary>
    Private Sub swTextBox_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.MouseUp
        If intScreenPartId <> 0 Or bEnableSpellChecking Then

            If e.Button = MouseButtons.Right Then
                ' The flag suppresses only one right-click. It is cleared here, so the next
                ' right-click shows the box's menu unless the spell checker sets the flag again.
                If usingSpellcheckerContextMenu = False Then
                    BuildScreenPartMenu()
                    ' PointToScreen followed by PointToClient gives back the same client point,
                    ' which is what Show expects relative to this box.
                    Dim myPoint As Point = New Point(e.X, e.Y)
                    Dim myScreenPoint As Point = Me.PointToScreen(myPoint)
                    Dim myClientPoint As Point = Me.PointToClient(myScreenPoint)
                    MyContextMenu.Show(Me, myClientPoint)
                Else
                    usingSpellcheckerContextMenu = False
                End If
            End If
        ElseIf e.Button = MouseButtons.Right Then
            ' Plain boxes get only the editing items, and they do not register as the phrase
            ' target.
            BuildEditingMenu()
            Dim myPoint As Point = New Point(e.X, e.Y)
            Dim myScreenPoint As Point = Me.PointToScreen(myPoint)
            Dim myClientPoint As Point = Me.PointToClient(myScreenPoint)
            MyContextMenu.Show(Me, myClientPoint)
        End If
    End Sub
    ''' <summary>
    ''' Registers this box as the phrase target first, so a phrase chosen from the menu goes here,
    ''' then refills the menu from scratch.
    ''' </summary>
    Private Sub BuildScreenPartMenu()
        If bSetWorxPhraseSender Then globals.swglobals.gWorxPhraseSender = Me
        MyContextMenu.Items.Clear()

        If MyContextMenu.Items.Count = 0 Then
            ' Spell-only boxes get just the editing items, matching what
            ' SpellChecker_ContextMenuCreated leaves out.
            If bEnableSpellChecking = False Then
                MyContextMenu.Items.Add("WorxPhrase", Nothing, AddressOf Me.swTextBox_Phrases)
                If Not (globals.swglobals.gNotesMiscKey = 0) And globals.swglobals.gNotesMiscKey > 0 And intScreenPartId > 0 Then
                    MyContextMenu.Items.Add("Notes", Nothing, AddressOf Me.swTextBox_Notes)
                End If
                MyContextMenu.Items.Add("-")
            End If

            MyContextMenu.Items.Add("Cut", Nothing, AddressOf Me.swTextBox_Cut)
            MyContextMenu.Items.Add("Copy", Nothing, AddressOf Me.swTextBox_Copy)
            MyContextMenu.Items.Add("Paste", Nothing, AddressOf Me.swTextBox_Paste)
            MyContextMenu.Items.Add("Undo", Nothing, AddressOf Me.swTextBox_Undo)
            MyContextMenu.Items.Add("Select All", Nothing, AddressOf Me.swTextBox_SelectAll)
        End If
    End Sub

    Private Sub BuildEditingMenu()
        MyContextMenu.Items.Clear()

        If MyContextMenu.Items.Count = 0 Then
            MyContextMenu.Items.Add("Cut", Nothing, AddressOf Me.swTextBox_Cut)
            MyContextMenu.Items.Add("Copy", Nothing, AddressOf Me.swTextBox_Copy)
            MyContextMenu.Items.Add("Paste", Nothing, AddressOf Me.swTextBox_Paste)
            MyContextMenu.Items.Add("Undo", Nothing, AddressOf Me.swTextBox_Undo)
            MyContextMenu.Items.Add("Select All", Nothing, AddressOf Me.swTextBox_SelectAll)
        End If
    End Sub

    ''' <summary>
    ''' Shows the single shared phrase form, owned by the MDI main window and not topmost. The
    ''' screen-part id is published globally for the form to read; the target box is whichever one
    ''' was last set as the phrase sender.
    ''' </summary>
    Private Sub swTextBox_Phrases(ByVal sender As Object, ByVal e As EventArgs)
        globals.swglobals.gWorxPhrase.TopMost = False
        globals.swglobals.gWorxPhrase.Owner = CType(globals.swglobals.gMdiWindowHandle, Form)
        globals.swglobals.gWorxPhraseScreenPartId = intScreenPartId
        globals.swglobals.gWorxPhrase.Show()
    End Sub
    Private Sub swTextBox_Notes(ByVal sender As Object, ByVal e As EventArgs)
    End Sub
    ''' <summary>
    ''' The menu handlers forward to the text box's own clipboard, undo and select-all methods.
    ''' </summary>
    Private Sub swTextBox_Cut(ByVal sender As Object, ByVal e As EventArgs)
        Me.Cut()
    End Sub
    Private Sub swTextBox_Copy(ByVal sender As Object, ByVal e As EventArgs)
        Me.Copy()
    End Sub
    Private Sub swTextBox_Paste(ByVal sender As Object, ByVal e As EventArgs)
        Me.Paste()
    End Sub
    Private Sub swTextBox_Undo(ByVal sender As Object, ByVal e As EventArgs)
        Me.Undo()
    End Sub
    Private Sub swTextBox_SelectAll(ByVal sender As Object, ByVal e As EventArgs)
        Me.SelectAll()
    End Sub
#Region " Type Restriction "

    ''' <summary>
    ''' Gates the messages set in the character modes and in Validating. requiredFieldsCheck and the
    ''' Leave regex check show theirs regardless of this setting.
    ''' </summary>
    Dim m_ShowErrorIcon As Boolean
    <Description("Show error icon."), Category("Validation")> _
    Public Property Z_Val_ShowErrorIcon() As Boolean
        Get
            Return m_ShowErrorIcon
        End Get
        Set(ByVal Value As Boolean)
            m_ShowErrorIcon = Value
        End Set
    End Property

    ''' <summary>
    ''' Meaning depends on the mode: allowed characters, forbidden characters, or the Custom regex
    ''' pattern.
    ''' </summary>
    Dim m_ValidText As String
    <Description("Tipo de texto permitido, texto no permitido, o la expresión regular a utlizar."), Category("Validation")> _
    Public Property Z_Val_ValidText() As String
        Get
            Return m_ValidText
        End Get
        Set(ByVal Value As String)
            m_ValidText = Value
        End Set
    End Property

    Dim m_MaskEdit As String
    <Description("Mask. #:Numbers, A:Uppercase, a: lowercase, &&:Uppercase and lowercase, $:Uppercase, lowercase and Numbers. Other characthers are fixed in the mask.") _
    , Category("Validation"), RefreshProperties(RefreshProperties.All)> _
    Public Property Z_Val_MaskEdit() As String
        Get
            Return m_MaskEdit
        End Get
        Set(ByVal Value As String)
            ' The field is stored before the mode changes, so the mode setter builds the mask from
            ' it. An empty mask leaves the mode as it was.
            m_MaskEdit = Value
            If Not m_MaskEdit = "" Then
                Z_Val_ValidationMode = ValidationModes.MaskEdit
            End If
        End Set
    End Property

    Dim m_FieldReference As String
    <Description("Field name to validate. Field name will show in required error message icon."), Category("Validation")> _
    Public Property Z_Val_FieldReference() As String
        Get
            Return m_FieldReference
        End Get
        Set(ByVal Value As String)
            m_FieldReference = Value
        End Set
    End Property

    Dim m_Required As Boolean
    <Description("Sets the field as required for validation."), Category("Validation")> _
    Public Property Z_Val_Required() As Boolean
        Get
            Return m_Required
        End Get
        Set(ByVal Value As Boolean)
            ' Required boxes must raise Validating; clearing the flag later does not turn
            ' CausesValidation back off.
            m_Required = Value
            If m_Required Then
                Me.CausesValidation = True
            End If
        End Set
    End Property

    Dim m_RegExPattern As RegularExpressionModes
    <Description("Define el patrón de expresión regular a utilizar."), Category("Validation")> _
    Public Property Z_Val_RegExPattern() As RegularExpressionModes
        Get
            Return m_RegExPattern
        End Get
        Set(ByVal Value As RegularExpressionModes)
            m_RegExPattern = Value
        End Set
    End Property

    Dim m_ValidationMode As ValidationModes
    <Description("Define el tipo de validation  a utilizar."), Category("Validation"), _
        RefreshProperties(RefreshProperties.All)> _
    Public Property Z_Val_ValidationMode() As ValidationModes
        Get
            Return m_ValidationMode
        End Get
        Set(ByVal Value As ValidationModes)
            ' Every mode except RegularExpression and MaskEdit drops the mask, and None also drops
            ' the valid text. Setting a mode does not re-check text already in the box.
            m_ValidationMode = Value
            Select Case m_ValidationMode
                Case ValidationModes.None
                    m_ValidText = ""
                    m_MaskEdit = ""
                Case ValidationModes.InvalidCharacters
                    m_MaskEdit = ""
                Case ValidationModes.Letters
                    m_MaskEdit = ""
                Case ValidationModes.Numbers
                    m_MaskEdit = ""
                Case ValidationModes.ValidCharacters
                    m_MaskEdit = ""
                Case ValidationModes.MaskEdit
                    ' getMask returns an n-by-2 array, so Length / 2 - 1 is the last row. For the
                    ' mask "(###) A", maskString becomes "(___) _" and maskValues "(###) A".
                    If Me.Z_Val_ValidationMode = ValidationModes.MaskEdit Then
                        If m_MaskEdit = "" Then m_MaskEdit = "Mask not set"
                        maskString = ""
                        maskValues = ""
                        Dim Mask As String(,) = getMask(m_MaskEdit)
                        For i As Integer = 0 To CInt(Mask.Length / 2 - 1)
                            maskString &= Mask(i, 0)
                            maskValues &= Mask(i, 1)
                        Next
                        ' Writing the blank mask raises TextChanged, whose first-change branch in
                        ' mask mode also sets maskText.
                        Me.Text = maskString
                    End If
            End Select
        End Set
    End Property

#Region " eventTextChanged "

    ''' <summary>
    ''' Single handler for every text change, whether typed, pasted or set by code. Each check
    ''' either accepts the text or writes Text again, which re-enters this handler; the flags tested
    ''' first make those re-entries return early.
    ''' </summary>
    Private Sub eventTextChanged_validText(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.TextChanged
        If vexit Then
            vexit = False
            Exit Sub
        End If

        ' On the second change in the box's life, the current text becomes lastText before any
        ' check, and thirdLoad then skips the copy at the end.
        If secondLoad = True Then
            lastText = Me.Text
            secondLoad = False
            thirdLoad = True
        End If


        If firstLoad Then
            secondLoad = True
            firstLoad = False
        End If

        ' Any change clears the required message; Validating or requiredFieldsCheck sets it again.
        Me.erpShowRequired.SetError(Me, "")

        ' Regex errors are set on Leave and cleared as soon as the user edits.
        If m_ValidationMode = ValidationModes.RegularExpression Then
            Me.erpShowError.SetError(Me, "")
        End If

        Dim ValidCharacters As Boolean = False
        Dim Aprobado As Boolean = True
        Dim N_Character As New Collection

        Select Case m_ValidationMode

            ' Each character must appear in m_ValidText. For m_ValidText "ABC" and text "AB1", '1'
            ' is collected, the text goes back to lastText and the caret moves to its end. An
            ' empty m_ValidText rejects every character.
            Case ValidationModes.ValidCharacters

                ' firstTime is False during the restore below, so the re-entrant change skips this
                ' block.
                If firstTime Then
                    Dim ValCharacters As String = m_ValidText
                    ValidCharacters = False

                    If Not Me.Text = "" Then

                        firstTime = False

                        Dim Character As String = Mid(Me.Text, Me.Text.Length, 1)
                        Dim ii As Integer

                        For i As Integer = 0 To Me.Text.Length - 1
                            For ii = 0 To ValCharacters.Length - 1
                                If Me.Text(i) = ValCharacters(ii) Then
                                    ValidCharacters = True
                                End If
                            Next
                            ' After the inner loop, ii always equals ValCharacters.Length, so the
                            ' test comes down to whether no match was found.
                            If ii = ValCharacters.Length And Not ValidCharacters Then
                                Aprobado = False
                                N_Character.Add(Me.Text(i))
                            End If
                            ValidCharacters = False
                        Next

                        ' Restoring lastText drops the whole change, not just the bad characters,
                        ' so a paste holding one bad character is refused entirely.
                        If Not Aprobado Then
                            If m_ShowErrorIcon Then showError(N_Character)
                            Me.Text = lastText
                            Me.SelectionStart = Me.Text.Length
                        Else
                            Me.erpShowError.SetError(Me, "")
                        End If
                        firstTime = True
                    Else
                        Me.erpShowError.SetError(Me, "")
                    End If

                    lastText = Me.Text
                End If


            ' Mirror of ValidCharacters: a character is rejected when it does appear in
            ' m_ValidText, so an empty list allows everything.
            Case ValidationModes.InvalidCharacters

                If firstTime Then
                    Dim ValCharacters As String = m_ValidText
                    ValidCharacters = False

                    If Not Me.Text = "" Then
                        firstTime = False
                        Dim Character As String = Mid(Me.Text, Me.Text.Length, 1)
                        Dim ii As Integer
                        For i As Integer = 0 To Me.Text.Length - 1
                            For ii = 0 To ValCharacters.Length - 1
                                If Me.Text(i) = ValCharacters(ii) Then
                                    ValidCharacters = True
                                End If
                            Next
                            If ii = ValCharacters.Length And ValidCharacters Then
                                Aprobado = False
                                N_Character.Add(Me.Text(i))
                            End If
                            ValidCharacters = False
                        Next

                        If Not Aprobado Then
                            If m_ShowErrorIcon Then showError(N_Character)
                            Me.Text = lastText
                            Me.SelectionStart = Me.Text.Length
                        Else
                            Me.erpShowError.SetError(Me, "")
                        End If
                        firstTime = True
                    Else
                        Me.erpShowError.SetError(Me, "")
                    End If
                    lastText = Me.Text
                End If

            Case ValidationModes.Letters

                If firstTime Then
                    ' Allows upper- and lower-case letters of LETTERS, space, comma, semicolon,
                    ' period and apostrophe; a digit or hyphen is rejected.
                    Dim ValCharacters As String = LETTERS & "aábcdeéfghiíjklmnñoópqrstuúüvwxyz" & " ,;.'"
                    ValidCharacters = False

                    If Not Me.Text = "" Then
                        firstTime = False

                        Dim Character As String = Mid(Me.Text, Me.Text.Length, 1)
                        Dim ii As Integer

                        For i As Integer = 0 To Me.Text.Length - 1
                            For ii = 0 To ValCharacters.Length - 1
                                If Me.Text(i) = ValCharacters(ii) Then
                                    ValidCharacters = True
                                End If
                            Next
                            If ii = ValCharacters.Length And Not ValidCharacters Then
                                Aprobado = False
                                N_Character.Add(Me.Text(i))
                            End If
                            ValidCharacters = False
                        Next

                        If Not Aprobado Then
                            If m_ShowErrorIcon Then showError(N_Character)
                            Me.Text = lastText
                            Me.SelectionStart = Me.Text.Length
                        Else
                            Me.erpShowError.SetError(Me, "")
                        End If
                        firstTime = True
                    Else
                        Me.erpShowError.SetError(Me, "")
                    End If

                    lastText = Me.Text
                End If

            Case ValidationModes.Numbers

                If firstTime Then
                    ' Allows digits, '.' and ','. A sign or a space is rejected, and the number or
                    ' position of separators is not checked.
                    Dim ValCharacters As String = NUMBERS & ".,"
                    ValidCharacters = False

                    If Not Me.Text = "" Then
                        firstTime = False

                        Dim Character As String = Mid(Me.Text, Me.Text.Length, 1)
                        Dim ii As Integer

                        For i As Integer = 0 To Me.Text.Length - 1
                            For ii = 0 To ValCharacters.Length - 1
                                If Me.Text(i) = ValCharacters(ii) Then
                                    ValidCharacters = True
                                End If
                            Next
                            If ii = ValCharacters.Length And Not ValidCharacters Then
                                Aprobado = False
                                N_Character.Add(Me.Text(i))
                            End If
                            ValidCharacters = False
                        Next

                        If Not Aprobado Then
                            If m_ShowErrorIcon Then showError(N_Character)
                            Me.Text = lastText
                            Me.SelectionStart = Me.Text.Length
                        Else
                            Me.erpShowError.SetError(Me, "")
                        End If
                        firstTime = True
                    Else
                        Me.erpShowError.SetError(Me, "")
                    End If
                    lastText = Me.Text
                End If

            ' Mask mode keeps Text the same length as maskString. Each edit is undone in Text and
            ' applied to maskText instead, and maskText is then written back.
            Case ValidationModes.MaskEdit

                ' This change was made by the mask code itself, so it is accepted as it stands.
                If maskBool Then
                    maskBool = False
                    Exit Sub
                End If

                ' The first change in this mode replaces whatever came in with the blank mask.
                ' firstTime is never set back to True in this mode, so later changes go to the
                ' editing branch.
                If firstTime Then

                    Me.Text = maskString
                    maskText = maskString
                    firstTime = False

                Else

                    ' An emptied box is handled further down by restoring the blank mask.
                    If Not Me.Text = "" Then

                        ' SelectionStart is already past the inserted character, so minus one is
                        ' the index of the typed character. It is clamped to 0 when the caret is
                        ' at the start, except after a deletion, whose '_' then goes in at index 0.
                        Dim currentSelection As Integer = Me.SelectionStart - 1
                        If currentSelection < 0 And keyType <> "BackSP" Then
                            currentSelection = 0
                        End If

                        Select Case keyType
                            ' A deletion leaves Text shorter than the mask. The missing characters
                            ' are put back as '_' just after the caret, then each position is
                            ' reconciled with the mask and with lastText.
                            Case "BackSP"

                                'Indica que si la posición del front insertado del inicio de la mascara en el mask input,
                                'Indica que si se sobrepasa el límite de caracteres que soporta la mascara, no hay que recorrer la mascara
                                'Ej.
                                '                  '1 23        <- mascara del input
                                '                  '? 23        <- caracteres recibidos del input
                                '                  'AreaCode: '  '  - CityCode: '  '  - UnitCode: '    '
                                '                  ' 234        <- texto recibido del input despu?s del procesamiento
                                '                  'AreaCode: ' 23  - CityCode: '  '  - UnitCode: '    '

                                Dim caracteresYaConsidTemp As String = ""       '-> almacena los caracteres ya considerados para la posterior validaci?n
                                Dim caracteresNoConsidTemp As String = ""       '-> almacena los caracteres no considerados en la mascara del input
                                Dim contIngCarEvaluacion As Integer = 0         '-> Contador de caracteres que se van recibiendo para evaluarlos con respecto a la m?scara
                                Dim contCaracteresYaCons As Integer = 0

                                ' The bound includes maskString.Length because the underscore step
                                ' skips as many indices as it adds, so exactly maskString.Length
                                ' characters come out. Example: with mask "__-__" and lastText
                                ' "12-34", Backspace after '2' leaves "1-34" with currentSelection
                                ' 0. i=0 takes '1', i=1 adds one '_' and jumps past 2, then '-',
                                ' '3' and '4' give "1_-34".
                                For i As Integer = 0 To maskString.Length
                                    If i = currentSelection + 1 Then
                                        For ii As Integer = 0 To maskString.Length - Me.Text.Length - 1
                                            caracteresNoConsidTemp &= "_"
                                            i += 1
                                        Next
                                    Else
                                        caracteresNoConsidTemp &= Me.Text(contIngCarEvaluacion)
                                        contIngCarEvaluacion += 1 'si no pasa a considerar el caracter normalmente se aumenta una vez 
                                    End If
                                Next

                                contIngCarEvaluacion = 0

                                'Se le a?ade el mask area al input texto de la caja de texto.
                                For i As Integer = 0 To maskString.Length - 1
                                    If caracteresNoConsidTemp(contIngCarEvaluacion) = maskString(i) Then
                                        caracteresYaConsidTemp &= maskString(i)
                                        contIngCarEvaluacion += 1
                                        contCaracteresYaCons += 1
                                    ElseIf contIngCarEvaluacion < caracteresNoConsidTemp.Length And contCaracteresYaCons < lastText.Length Then
                                        If caracteresNoConsidTemp(contIngCarEvaluacion) = lastText(contCaracteresYaCons) Then
                                            caracteresYaConsidTemp &= lastText(contCaracteresYaCons)
                                            contIngCarEvaluacion += 1
                                            contCaracteresYaCons += 1
                                        Else
                                            caracteresYaConsidTemp &= maskString(i)
                                            contIngCarEvaluacion += 1
                                            contCaracteresYaCons += 1
                                        End If
                                    Else
                                        caracteresYaConsidTemp &= maskString(i)
                                        contIngCarEvaluacion += 1
                                        contCaracteresYaCons += 1
                                    End If
                                Next

                                ' vexit makes the TextChanged raised below return at once; keyType
                                ' is reset so that later changes by code are not read as
                                ' deletions.
                                vexit = True
                                keyType = "Nothing"

                                lastText = caracteresYaConsidTemp
                                maskText = caracteresYaConsidTemp
                                Me.Text = caracteresYaConsidTemp
                                ' The caret lands on the freed slot, index 1 in the example above.
                                Me.SelectionStart = currentSelection + 1

                                Exit Sub

                            Case "Other"

                                ' Typing past the last slot is refused: maskText goes back and the
                                ' caret stays at the end.
                                If currentSelection >= maskString.Length Then
                                    maskBool = True
                                    Me.Text = maskText
                                    Me.Select(currentSelection + 1, 0)
                                Else
                                    ' Text is one character longer here, so the typed character
                                    ' sits at currentSelection. Literal positions are skipped to
                                    ' the next '_', so typing '3' at the '-' of "12-__" fills
                                    ' index 3 and gives "12-3_".
                                    Dim Character As String = Me.Text(currentSelection)
                                    While Not maskString(currentSelection) = "_" And currentSelection < maskString.Length - 1
                                        currentSelection += 1
                                    End While
                                    ' Classes: # is a digit, A an upper-case letter, a a
                                    ' lower-case letter, & either case, and $ either case or a
                                    ' digit, all drawn from LETTERS and NUMBERS.
                                    If maskValues(currentSelection) = "#" Or maskValues(currentSelection) = "A" Or maskValues(currentSelection) = "a" Or maskValues(currentSelection) = "&" Or maskValues(currentSelection) = "$" Then
                                        Select Case maskValues(currentSelection)
                                            Case "#"
                                                For i As Integer = 0 To NUMBERS.Length - 1
                                                    If Character = NUMBERS(i) Then
                                                        validCharBool = True
                                                        Exit For
                                                    End If
                                                Next
                                            Case "A"
                                                For i As Integer = 0 To LETTERS.Length - 1
                                                    If Character = LETTERS(i) Then
                                                        validCharBool = True
                                                        Exit For
                                                    End If
                                                Next
                                            Case "a"
                                                For i As Integer = 0 To LETTERS.Length - 1
                                                    If Character = CStr(LETTERS(i)).ToLower Then
                                                        validCharBool = True
                                                        Exit For
                                                    End If
                                                Next
                                            Case "&"
                                                For i As Integer = 0 To LETTERS.Length - 1
                                                    If Character = CStr(LETTERS(i)).ToLower Or Character = LETTERS(i) Then
                                                        validCharBool = True
                                                        Exit For
                                                    End If
                                                Next
                                            Case "$"
                                                For i As Integer = 0 To LETTERS.Length - 1
                                                    If Character = CStr(LETTERS(i)).ToLower Or Character = LETTERS(i) Then
                                                        validCharBool = True
                                                        Exit For
                                                    End If
                                                Next
                                                If Not validCharBool Then
                                                    For i As Integer = 0 To NUMBERS.Length - 1
                                                        If Character = NUMBERS(i) Then
                                                            validCharBool = True
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                        End Select
                                        ' The new text copies maskText and puts the character in
                                        ' the chosen slot, so the length stays maskString.Length
                                        ' and whatever the slot held is overwritten.
                                        If validCharBool Then
                                            Dim newMaskText As String = ""
                                            For i As Integer = 0 To maskString.Length - 1
                                                If i = currentSelection Then
                                                    newMaskText &= Character
                                                Else
                                                    If i < maskText.Length Then
                                                        newMaskText &= maskText(i)
                                                    End If
                                                End If
                                            Next
                                            maskText = newMaskText
                                            maskBool = True
                                            Me.Text = maskText
                                            Me.Select(currentSelection + 1, 0)
                                            validCharBool = False
                                        Else
                                            ' A character outside the class is dropped, and the
                                            ' caret stays before the slot.
                                            maskBool = True
                                            Me.Text = maskText
                                            Me.Select(currentSelection, 0)
                                        End If

                                    Else
                                        ' No '_' was found before the end, so the keystroke is
                                        ' dropped and the caret moves on.
                                        maskBool = True
                                        Me.Text = maskText
                                        Me.Select(currentSelection + 1, 0)
                                    End If
                                End If

                            ' Changes not caused by a key, such as binding or code setting Text,
                            ' are taken as the new masked text without checking them against the
                            ' mask.
                            Case Else
                                lastText = Me.Text

                                'Si es que el valor de Nothing o nulo lo eligiera, es necesario agregarlo de último para indicar por defecto
                                'que proceda con lo de abajo y solo lo hará en éste único caso de selección.
                                If keyType = "Nothing" Or keyType Is Nothing Then
                                    maskText = Me.Text
                                    Exit Sub
                                Else
                                    maskBool = True
                                    Me.Text = maskText
                                    If currentSelection >= 0 Then
                                        Me.Select(currentSelection + 1, 0)
                                    Else
                                        Me.Select(0, 0)
                                    End If
                                End If
                        End Select

                        ' Reset so that the next change made by code is taken as one.
                        keyType = "Nothing"

                    End If

                End If

                ' Once no '_' remains, the mask is complete and any required message is cleared.
                Dim validText As Boolean = True

                For i As Integer = 0 To Me.Text.Length - 1
                    If Me.Text(i) = "_" Then validText = False
                Next

                If validText Then Me.erpShowRequired.SetError(Me, "")

                ' An emptied box gets the blank mask back.
                If Me.Text = "" Then ValidText_limpiaMaskEdit()

        End Select

        ' Except on the second change, the final text becomes lastText for the next restore or
        ' comparison.
        If Not thirdLoad Then
            lastText = Me.Text
        Else
            thirdLoad = False
        End If

    End Sub

    ''' <summary>
    ''' Splits a mask pattern into rows of (shown character, class). A class letter becomes '_' with
    ''' the letter as its class; any other character is a literal that is both shown and matched as
    ''' itself. "A-#" gives the rows ('_','A'), ('-','-') and ('_','#').
    ''' </summary>
    Private Function getMask(ByVal p_Pattern As String) As String(,)
        Dim Mask(p_Pattern.Length - 1, 1) As String


        For i As Integer = 0 To p_Pattern.Length - 1

            If p_Pattern(i) = "#" Or p_Pattern(i) = "A" Or p_Pattern(i) = "a" Or p_Pattern(i) = "&" Or p_Pattern(i) = "$" Then

                Select Case CChar(p_Pattern(i))
                    Case "#"
                        Mask(i, 1) = "#"
                    Case "A"
                        Mask(i, 1) = "A"
                    Case "a"
                        Mask(i, 1) = "a"
                    Case "&"
                        Mask(i, 1) = "&"
                    Case "$"
                        Mask(i, 1) = "$"
                End Select
                Mask(i, 0) = "_"
            Else
                Mask(i, 0) = p_Pattern(i)
                Mask(i, 1) = p_Pattern(i)
            End If

        Next

        getMask = Mask

    End Function
#End Region

#Region "eventKeyPress_validText "

    ''' <summary>
    ''' KeyPress comes before the text change it causes, so keyType is ready when TextChanged reads
    ''' it. Backspace is recognised by its character code 8; every other character that raises
    ''' KeyPress counts as typing.
    ''' </summary>
    Public Sub eventKeyPress_validText(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

    Select Case e.KeyChar
        Case ChrW(CInt(Keys.Back))
            keyType = "BackSP"

        Case Else
            keyType = "Other"
    End Select

    ' A first keystroke in an emptied mask box starts from the blank mask.
    If m_ValidationMode = ValidationModes.MaskEdit Then
        If Me.Text = "" Then Me.Text = maskString
    End If

    End Sub

#End Region

#Region "eventKeyUp_validText "

    ''' <summary>
    ''' Delete does not raise KeyPress, so KeyDown marks it. By KeyUp its change has been handled,
    ''' so the mark is cleared and a later change by code is not taken for a deletion. F9 opens
    ''' phrases for screen-part boxes.
    ''' </summary>
    Public Sub eventKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp

        'If the user presses the Delete key...
        If e.KeyCode = Keys.Delete Then
            keyType = "Nothing"
        End If

        'If the user presses the F9 key...
        If e.KeyCode = Keys.F9 Then
            If intScreenPartId <> 0 Then
                swTextBox_Phrases(sender, e)
            End If
        End If

    End Sub
    'Becaue CTRL+DEL does not execute the eventKeyUp_validText "function"
    Public Sub eventKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Delete raises no KeyPress, so it is marked here as a deletion before its TextChanged.
        If e.KeyCode = Keys.Delete Then
            keyType = "BackSP"
        End If
    End Sub

#End Region

#Region "ValidText_limpiaMaskEdit "

    ''' <summary>
    ''' Restores the blank mask in mask mode. Setting Text re-enters TextChanged, which can write
    ''' Text itself, so the assignment repeats until the box shows exactly maskString.
    ''' </summary>
    Public Sub ValidText_limpiaMaskEdit()

        If m_ValidationMode = ValidationModes.MaskEdit Then
            Do While Not Me.Text = maskString
                Me.Text = maskString
            Loop
        End If

    End Sub

#End Region

#Region "ValidText_obtieneValor    "
    ''' <summary>
    ''' Writes a value into a mask box with the same repeat-until-equal loop; outside mask mode
    ''' nothing happens.
    ''' </summary>
    Public Sub ValidText_obtieneValor(ByVal p_strValor As String)

        If m_ValidationMode = ValidationModes.MaskEdit Then
            ' An empty value is shown as the blank mask, which is what an emptied box gets back.
            If p_strValor = "" Then p_strValor = maskString
            Do While Not Me.Text = p_strValor
                Me.Text = p_strValor
            Loop
        End If

    End Sub
#End Region

#Region "eventValidating_validText "

    ''' <summary>
    ''' Runs when focus leaves a box that causes validation. The checks are skipped while isRequired
    ''' is 1, that is, after cancelrequiredFieldsCheck until the form loads again. Setting e.Cancel
    ''' keeps focus in the box.
    ''' </summary>
    Public Sub eventValidating_validText(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Validating
        If m_Required And isRequired = 0 Then
            Select Case m_ValidationMode
                Case ValidationModes.MaskEdit
                    ' validText is True when a '_' placeholder remains, so it marks the failing
                    ' case. In this mode an empty text is not flagged, nor is a shorter bound value
                    ' that holds no '_'.
                    Dim validText As Boolean = False
                    If Not Me.Text = "" Then
                        For i As Integer = 0 To Me.Text.Length - 1
                            If Me.Text(i) = "_" Then
                                validText = True
                                Exit For
                            End If
                        Next
                    End If
                    If validText Then
                        e.Cancel = True
                        If m_ShowErrorIcon Then
                            Me.erpShowError.SetError(Me, "")
                            Me.erpShowRequired.SetError(Me, "Field " & m_FieldReference & " is required!")
                        End If
                    End If
                ' Other modes only require some text, and whitespace counts as text.
                Case Else
                    If Me.Text = "" Then
                        e.Cancel = True
                        If m_ShowErrorIcon Then
                            Me.erpShowError.SetError(Me, "")
                            Me.erpShowRequired.SetError(Me, "Field " & m_FieldReference & " is required!")
                        End If
                    End If
            End Select
        End If
    End Sub

#End Region

#Region "eventValidated_validText "

    ''' <summary>
    ''' Once validation passes, the required message is cleared.
    ''' </summary>
    Public Sub eventValidated_validText(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Validated
        Me.erpShowRequired.SetError(Me, "")
    End Sub

#End Region

#Region " eventoEnter_validText "

    ''' <summary>
    ''' Entering the box records it as the last focused control.
    ''' </summary>
    Public Sub eventoEnter_validText(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        Dim validText As Boolean = False
        globals.swglobals.gLastControl = Me
        If Not sSubstituterTagName = "" Then
            globals.swglobals.gTempString1 = ""
            Dim sSubstituterTagString As String
            sSubstituterTagString = "##" & sSubstituterTagName & "##"
            ' The global result string is cleared before the modal form opens. The box therefore
            ' receives whatever the form leaves in that string, or an empty string if the form
            ' leaves nothing.
            Dim SubstituterForm As New globals.PhraseSubstituter(sSubstituterTagString, sSubstituterTagString)
            SubstituterForm.StartPosition = FormStartPosition.CenterScreen
            SubstituterForm.ShowDialog()
            SubstituterForm.Dispose()
            Me.Text = globals.swglobals.gTempString1
        Else
            If bSetWorxPhraseSender Then globals.swglobals.gWorxPhraseSender = Me
            Dim i As Integer
            ' Puts the caret on the first '_', or at the end when there is none, because i
            ' finishes at Text.Length; for "12-__" the caret goes to 3.
            For i = 0 To Me.Text.Length - 1
                If Me.Text(i) = "_" Then
                    validText = True
                    Exit For
                End If
            Next
            Me.SelectionStart = i
        End If
    End Sub

#End Region

#Region "showError "

    ''' <summary>
    ''' pInvalidCharacters is a 1-based Collection that lists a character once per occurrence, so
    ''' "11" yields '1' twice.
    ''' </summary>
    Private Sub showError(ByVal pInvalidCharacters As Collection)
        If pInvalidCharacters.Count > 1 Then
            Dim temp As String = ""
            For Each Character As String In pInvalidCharacters
                temp &= "'" & Character & "', "
            Next
            ' Trim drops the final space, and Remove, indexed from the untrimmed length, drops the
            ' last comma, so "'1', '2', " becomes "'1', '2'".
            Me.erpShowError.SetError(Me, "Characters (" & temp.Trim.Remove(temp.Length - 2, 1) & ") are not allowed!")
        Else
            Me.erpShowError.SetError(Me, "Character ('" & CStr(pInvalidCharacters(1)) & "') is not allowed!")
        End If
    End Sub
    ''' <summary>
    ''' Used by requiredFieldsCheck, which shows the message whatever Z_Val_ShowErrorIcon says.
    ''' </summary>
    Private Sub muestraRequired()
        Me.erpShowError.SetError(Me, "")
        Me.erpShowRequired.SetError(Me, "Field " & m_FieldReference & " is Required!")
    End Sub

#End Region

#Region " requiredFieldsCheck and CancelrequiredFieldsCheck "
    ''' <summary>
    ''' Suspends required checks on every swTextBox up to four levels below the form (the form's
    ''' children and three levels of nested containers) and clears both indicators. While a box is
    ''' suspended, Validating does not cancel focus changes for it; the host form's next Load turns
    ''' the checks back on.
    ''' </summary>
    Public Shared Sub cancelrequiredFieldsCheck(ByVal pForm As Form)
        ' Boxes nested deeper than four levels are not reached.
        For i As Integer = pForm.Controls.Count - 1 To 0 Step -1

            If TypeOf pForm.Controls(i) Is swTextBox Then
                CType(pForm.Controls(i), swTextBox).isRequired = 1
                CType(pForm.Controls(i), swTextBox).erpShowError.SetError(CType(pForm.Controls(i), swTextBox), "")
                CType(pForm.Controls(i), swTextBox).erpShowRequired.SetError(CType(pForm.Controls(i), swTextBox), "")
            End If

            For ii As Integer = pForm.Controls(i).Controls.Count - 1 To 0 Step -1

                If TypeOf pForm.Controls(i).Controls(ii) Is swTextBox Then
                    CType(pForm.Controls(i).Controls(ii), swTextBox).isRequired = 1
                    CType(pForm.Controls(i).Controls(ii), swTextBox).erpShowError.SetError(CType(pForm.Controls(i).Controls(ii), swTextBox), "")
                    CType(pForm.Controls(i).Controls(ii), swTextBox).erpShowRequired.SetError(CType(pForm.Controls(i).Controls(ii), swTextBox), "")
                End If

                For iii As Integer = pForm.Controls(i).Controls(ii).Controls.Count - 1 To 0 Step -1

                    If TypeOf pForm.Controls(i).Controls(ii).Controls(iii) Is swTextBox Then
                        CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).isRequired = 1
                        CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).erpShowError.SetError(CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox), "")
                        CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).erpShowRequired.SetError(CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox), "")
                    End If

                    For iv As Integer = pForm.Controls(i).Controls(ii).Controls(iii).Controls.Count - 1 To 0 Step -1

                        If TypeOf pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv) Is swTextBox Then
                            CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).isRequired = 1
                            CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).erpShowError.SetError(CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox), "")
                            CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).erpShowRequired.SetError(CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox), "")
                        End If

                    Next

                Next

            Next

        Next
    End Sub

    ''' <summary>
    ''' Walks the same four levels and marks every required box that is empty or, in mask mode,
    ''' still holds a '_'. Every failing box is marked, not just the first, and the function returns
    ''' True when none failed. isRequired is not consulted, so the check runs even after
    ''' cancelrequiredFieldsCheck.
    ''' </summary>
    Public Shared Function requiredFieldsCheck(ByVal pForm As Form) As Boolean

        Dim smsError As Boolean = False

        For i As Integer = pForm.Controls.Count - 1 To 0 Step -1

            If TypeOf pForm.Controls(i) Is swTextBox Then

                If CType(pForm.Controls(i), swTextBox).Text = "" And CType(pForm.Controls(i), swTextBox).Z_Val_Required Then
                    CType(pForm.Controls(i), swTextBox).muestraRequired()
                    smsError = True
                End If

                ' An empty mask box was already caught by the empty test above; this test adds
                ' partly filled masks.
                If CType(pForm.Controls(i), swTextBox).m_ValidationMode = ValidationModes.MaskEdit And CType(pForm.Controls(i), swTextBox).Z_Val_Required Then
                    If Not CType(pForm.Controls(i), swTextBox).Text = "" Then
                        For ii As Integer = 0 To CType(pForm.Controls(i), swTextBox).Text.Length - 1
                            If CType(pForm.Controls(i), swTextBox).Text(ii) = "_" Then
                                CType(pForm.Controls(i), swTextBox).muestraRequired()
                                smsError = True
                                Exit For
                            End If
                        Next
                    End If
                End If

            End If

            For ii As Integer = pForm.Controls(i).Controls.Count - 1 To 0 Step -1

                If TypeOf pForm.Controls(i).Controls(ii) Is swTextBox Then

                    If CType(pForm.Controls(i).Controls(ii), swTextBox).Text = "" And CType(pForm.Controls(i).Controls(ii), swTextBox).Z_Val_Required Then
                        CType(pForm.Controls(i).Controls(ii), swTextBox).muestraRequired()
                        smsError = True
                    End If

                    If CType(pForm.Controls(i).Controls(ii), swTextBox).m_ValidationMode = ValidationModes.MaskEdit And CType(pForm.Controls(i).Controls(ii), swTextBox).Z_Val_Required Then
                        If Not CType(pForm.Controls(i).Controls(ii), swTextBox).Text = "" Then
                            For j As Integer = 0 To CType(pForm.Controls(i).Controls(ii), swTextBox).Text.Length - 1
                                If CType(pForm.Controls(i).Controls(ii), swTextBox).Text(j) = "_" Then
                                    CType(pForm.Controls(i).Controls(ii), swTextBox).muestraRequired()
                                    smsError = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                End If

                For iii As Integer = pForm.Controls(i).Controls(ii).Controls.Count - 1 To 0 Step -1

                    If TypeOf pForm.Controls(i).Controls(ii).Controls(iii) Is swTextBox Then

                        If CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).Text = "" And CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).Z_Val_Required Then
                            CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).muestraRequired()
                            smsError = True
                        End If

                        If CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).m_ValidationMode = ValidationModes.MaskEdit And CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).Z_Val_Required Then
                            If Not CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).Text = "" Then
                                For j As Integer = 0 To CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).Text.Length - 1
                                    If CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).Text(j) = "_" Then
                                        CType(pForm.Controls(i).Controls(ii).Controls(iii), swTextBox).muestraRequired()
                                        smsError = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If

                    End If

                    For iv As Integer = pForm.Controls(i).Controls(ii).Controls(iii).Controls.Count - 1 To 0 Step -1

                        If TypeOf pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv) Is swTextBox Then

                            If CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).Text = "" And CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).Z_Val_Required Then
                                CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).muestraRequired()
                                smsError = True
                            End If

                            If CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).m_ValidationMode = ValidationModes.MaskEdit And CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).Z_Val_Required Then
                                If Not CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).Text = "" Then
                                    For j As Integer = 0 To CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).Text.Length - 1
                                        If CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).Text(j) = "_" Then
                                            CType(pForm.Controls(i).Controls(ii).Controls(iii).Controls(iv), swTextBox).muestraRequired()
                                            smsError = True
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If

                        End If

                    Next

                Next

            Next

        Next

        If smsError Then
            Return False
        Else
            Return True
        End If

    End Function

#End Region

#Region " eventoLeave_validText "

    ''' <summary>
    ''' Regex checking happens only here, on leaving a non-empty RegularExpression box. Custom mode
    ''' with no pattern exits without touching the indicator.
    ''' </summary>
    Private Sub eventoLeave_validText(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        Dim validExpression As String
        Dim smsExpression As String

        If Not Me.Text = "" Then
            validExpression = ""
            smsExpression = ""
            If m_ValidationMode = ValidationModes.RegularExpression Then
                Select Case m_RegExPattern
                    Case RegularExpressionModes.Custom
                        If Not m_ValidText = "" Then
                            validExpression = m_ValidText
                        Else
                            Exit Sub
                        End If
                    Case RegularExpressionModes.Email
                        validExpression = EMAIL
                        smsExpression = "Email address"
                    Case RegularExpressionModes.Url
                        validExpression = URL
                        smsExpression = "URL"
                    Case RegularExpressionModes.IP
                        validExpression = IP
                        smsExpression = "IP"
                    Case RegularExpressionModes.Dates
                        validExpression = DATEC
                        smsExpression = "Date"
                    Case RegularExpressionModes.Zip
                        validExpression = ZIP
                        smsExpression = "Zip code"
                End Select

                ' IsMatch finds the pattern anywhere in the text unless it is anchored. DATEC and
                ' ZIP therefore accept surrounding text, while IP and EMAIL must match the whole
                ' value.
                If Not Regex.IsMatch(Me.Text, validExpression) Then
                    If m_RegExPattern = RegularExpressionModes.Custom Then
                        Me.erpShowError.SetError(Me, "The entered value does not have" & vbCr & "a valid format for the field.")
                    Else
                        Me.erpShowError.SetError(Me, "The entered value does not have" & vbCr & "a valid format for " & smsExpression & ".")
                    End If
                    ' Focus is put back and the text is selected so the user can retype it; Leave
                    ' itself cannot be cancelled, unlike Validating.
                    Me.Select()
                    Me.SelectAll()
                Else
                    Me.erpShowError.SetError(Me, "")
                End If
            Else
                Me.erpShowError.SetError(Me, "")
            End If
        Else
            Me.erpShowError.SetError(Me, "")
        End If
    End Sub

#End Region


    ''' <summary>
    ''' The box is on its form by the time its handle is made, before the form loads.
    ''' </summary>
    Private Sub eventHandleCreated_ValidText(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleCreated
        miForm = Me.FindForm()
    End Sub

    ''' <summary>
    ''' Each load of the host form re-enables required checks suspended by
    ''' cancelrequiredFieldsCheck.
    ''' </summary>
    Private Sub eventLoad_ValidTextForm(ByVal sender As Object, ByVal e As System.EventArgs) Handles miForm.Load
        If isRequired = 1 Then isRequired = 0
    End Sub
#End Region

    ''' <summary>
    ''' Created as a field initializer, so it exists before the constructor body sets its
    ''' dictionary. WithEvents wires DictionaryChanged and ContextMenuCreated to the handlers above.
    ''' </summary>
    Public WithEvents spellchecker As C1SpellChecker = New C1SpellChecker()
End Class
