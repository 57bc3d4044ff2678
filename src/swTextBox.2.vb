' Extends the Windows Forms TextBox with per-keystroke character filtering, a fill-in mask,
' regular-expression checks on leaving, required-field checks and a right-click menu tied to
' shared global state. The designer-visible Z_Val_ properties pick a ValidationMode, and setting a
' mask builds maskString and maskValues through getMask and shows the blank mask. KeyDown and
' KeyPress record in keyType what kind of key caused the next change. The TextChanged handler
' reads keyType, lastText and maskText to accept, rebuild or roll back the text, using maskBool
' and vexit to ignore the changes it makes itself. Validating, the Shared requiredFieldsCheck and
' cancelrequiredFieldsCheck, and the form's Load event share the isRequired flag to switch the
' required check off and on again.
Option Explicit On

Imports System.ComponentModel
Imports System.Windows.Forms
Imports melralin.solutions.globals.swglobals

''' <summary>
''' Each instance keeps its own mask and rollback state in the fields below; only the two
''' required-field checks are Shared, and they reach other instances through a form's control tree.
''' </summary>
Public Class swTextBox
    Inherits System.Windows.Forms.TextBox

    'Declara variable de MENU
    Dim MyContextMenu As New ContextMenu()
    'Declare las variables para el ValidText
    Dim firstTime As Boolean = True                       'Controla si es la primera vez que entra al textBox
    ''' <summary>
    ''' Works with secondLoad and thirdLoad as a three-step sequence over the first text changes:
    ''' the first change arms secondLoad, the second stores its text in lastText and sets thirdLoad,
    ''' and the end of that second change then skips its usual lastText update once.
    ''' </summary>
    Dim firstLoad As Boolean = True                       'Controla la primera vez que se carga el form
    Dim secondLoad As Boolean = False                     'Controla que no demore una carga, se usa para controlar el texto anterior
    Dim thirdLoad As Boolean = False                      'Controla cuando termina de cargar la masked
    ''' <summary>
    ''' Text to restore when a character check fails, and in MaskEdit mode the previous text that a
    ''' deletion is rebuilt against.
    ''' </summary>
    Dim lastText As String = ""                           'Control del último texto ingresado para resptadar otras masked
    ''' <summary>
    ''' Holds "BackSP" after Backspace or Delete, "Other" after any other typed character, and
    ''' "Nothing" or Nothing when the next change comes from code; the MaskEdit branch of
    ''' TextChanged is chosen from it.
    ''' </summary>
    Dim keyType As String                                 'Control del Input
    ''' <summary>
    ''' Blank form of the mask, with "_" in each fill-in slot and the literals kept, for example
    ''' "__/__" for the pattern "##/##".
    ''' </summary>
    Dim maskString As String                              'Variable que guarda la máscara en String
    ''' <summary>
    ''' Same length as maskString, holding the slot type (#, A, a, &amp; or $) at each slot and the
    ''' literal elsewhere, for example "##/##".
    ''' </summary>
    Dim maskValues As String                              'Variable que guarda el valor correspondiente a cada posición de la mask
    ''' <summary>
    ''' The accepted masked text; keystrokes are merged into it, and it is written back whenever
    ''' input is rejected.
    ''' </summary>
    Dim maskText As String                                'Variable que contiene el texto de la masked
    ''' <summary>
    ''' Set just before the handler writes Me.Text itself in MaskEdit mode, so the nested
    ''' TextChanged returns at once and clears it again.
    ''' </summary>
    Dim maskBool As Boolean = False                       'Bool que controla el duplicado del keyPress
    ''' <summary>
    ''' Set by the slot-type check when the typed character fits, and reset after that character has
    ''' been placed.
    ''' </summary>
    Dim validCharBool As Boolean = False                  'Se niega el carater de la máscara
    ''' <summary>
    ''' A value of 1 turns off the Validating required check; cancelrequiredFieldsCheck sets it and
    ''' the form's Load handler puts it back to 0.
    ''' </summary>
    Dim isRequired As Byte = 0                            'Control de la validación por cuaquier error
    ''' <summary>
    ''' Set before the Backspace rebuild writes Me.Text, so the TextChanged raised by that write
    ''' returns at once and clears it.
    ''' </summary>
    Dim vexit As Boolean = False                          'Muestra el error

    ''' <summary>
    ''' At construction the box has no parent yet, so FindForm yields Nothing here; the
    ''' HandleCreated handler assigns it again, and because the field is WithEvents the Load handler
    ''' follows the new form.
    ''' </summary>
    Private WithEvents miForm As System.Windows.Forms.Form = Me.FindForm 'Form en el cual reside el text

    ''' <summary>
    ''' Assigning MyContextMenu replaces the built-in text box menu; MouseUp fills it and shows it
    ''' on a right-button release.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'La llamada es requerida por el Diseñador de Windows Forms.
        InitializeComponent()

        'Agregue cualquier inicialización después de la llamada a InitializeComponent()
        Me.ContextMenu = MyContextMenu
        If intScreenPartId <> 0 Then Me.BackColor = System.Drawing.Color.PapayaWhip
    End Sub

#Region " Propiedades "
    Public strColumnName As String
    Public strTableName As String
    Public intControlId As Int32
    Public sDataType As String
    Public bIsKey As Boolean
    ''' <summary>
    ''' Public, so assigning it directly skips the PapayaWhip coloring that ZScreenPartId applies. A
    ''' nonzero value also decides which menu, double-click and F9 actions the box offers.
    ''' </summary>
    Public intScreenPartId As Int32
    Public bNotesMiscKey As Boolean
    ''' <summary>
    ''' When False, neither a right-click nor Enter records this box in gWorxPhraseSender.
    ''' </summary>
    Public bSetWorxPhraseSender As Boolean = True
    ''' <summary>
    ''' The Z properties from here down to ZScreenPartId only store their values in the public
    ''' fields above; ZScreenPartId additionally recolors the box.
    ''' </summary>
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZColumnName() As String
        Get
            Return strColumnName
        End Get
        Set(ByVal Value As String)
            strColumnName = Value
        End Set
    End Property
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZTableName() As String
        Get
            Return strTableName
        End Get
        Set(ByVal Value As String)
            strTableName = Value
        End Set
    End Property
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZDataType() As String
        Get
            Return sDataType
        End Get
        Set(ByVal Value As String)
            sDataType = Value
        End Set
    End Property
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZControlId() As Int32
        Get
            Return intControlId
        End Get
        Set(ByVal Value As Int32)
            intControlId = Value
        End Set
    End Property
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZIsKey() As Boolean
        Get
            Return bIsKey
        End Get
        Set(ByVal Value As Boolean)
            bIsKey = Value
        End Set
    End Property

    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZNotesMiscKey() As Boolean
        Get
            Return bNotesMiscKey
        End Get
        Set(ByVal Value As Boolean)
            bNotesMiscKey = Value
        End Set
    End Property
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Visible)> Public Property ZScreenPartId() As Int32
        Get
            Return intScreenPartId
        End Get
        Set(ByVal Value As Int32)
            intScreenPartId = Value
            ' A nonzero id marks the box PapayaWhip; setting it back to 0 does not restore the
            ' earlier color.
            If Value <> 0 Then Me.BackColor = System.Drawing.Color.PapayaWhip
        End Set
    End Property
#End Region

#Region "Convertir Datos de la base en DataBinding"
    ''' <summary>
    ''' Has the ConvertEventHandler shape used by Binding Format events. It acts only when text is
    ''' requested, shows DBNull as an empty string, and sends any other value through CInt, which
    ''' rounds a fraction, so 42.6 shows as "43".
    ''' </summary>
    Public Sub IntToString(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        'Verficar el tipo que se solicita
        If Not cevent.DesiredType Is GetType(String) Then
            Return
        Else
            'Como es un formateo entre tipos,
            '   primero compruebe si la fecha es nula de la base
            If cevent.Value Is DBNull.Value Then
                ' si hay datos nulos, sólo regresar a lo que
                '   estaba originalmente:  la base de datos DBNull valor
                cevent.Value = ""
            Else
                '   Lo único que queda es que cevent tiene un int como valor
                '   Convertirlo en entero y formatear el valor para desplegar
                cevent.Value = CInt(cevent.Value).ToString()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Parse-direction partner of IntToString: it acts only when an Integer is requested, and other
    ''' text goes through Int32.Parse, which throws on text such as "12a".
    ''' </summary>
    Public Sub StringToInt(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        'Verficar el tipo que se solicita
        If Not cevent.DesiredType Is GetType(Integer) Then
            Return
        Else
            'Como es un formateo entre tipos,
            '   primero compruebe si hay una entrada nula del usuario
            If Not cevent.Value Is "" Then
                'Lo único que queda es la analisis de una cadena fecha
                cevent.Value = Int32.Parse(cevent.Value.ToString())
            Else
                'No hizo ninguna entrada. Escribir un valor BD Nulo
                cevent.Value = DBNull.Value
            End If
        End If
    End Sub
    ''' <summary>
    ''' Shows DBNull as an empty string and any other value as a date in the "d" format, the short
    ''' date pattern of the current culture.
    ''' </summary>
    Public Sub DateToString(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        'Verficar el tipo que se solicita
        If Not cevent.DesiredType Is GetType(String) Then
            Return
        Else
            'Como es un formateo entre tipos, 
            'primero compruebe si la fecha es nula de la base
            If cevent.Value Is DBNull.Value Then
                ' si hay datos nulos, sólo regresar a lo que
                '   estaba originalmente:  la base de datos DBNull valor
                cevent.Value = ""
            Else
                'Lo único que queda es que cevent tiene un valor fecha
                'convierta al tipo fecha y use el la instancia DateTime
                'toString método de formatear el valor para visualizar
                cevent.Value = CDate(cevent.Value).ToString("d")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Parse-direction partner of DateToString. Blank text and the unfilled date masks "__/__/____"
    ''' and "_/__/____" go back as DBNull, so an untouched masked date box stores no date; any other
    ''' text goes to DateTime.Parse, which throws when it cannot read it.
    ''' </summary>
    Public Sub StringToDate(ByVal sender As Object, ByVal cevent As ConvertEventArgs)
        'Verficar el tipo que se solicita
        If Not cevent.DesiredType Is GetType(System.DateTime) Then
            Return
        Else
            'Como es un formateo entre tipos,
            'primero compruebe si hay una entrada nula del usuario
            If (cevent.Value.ToString.Trim = "" Or _
            cevent.Value.ToString.Trim = "__/__/____" Or _
            cevent.Value.ToString.Trim = "_/__/____") = True Then
                'No hizo ninguna entrada. Escribir un valor BD Nulo
                cevent.Value = DBNull.Value
                Return
            Else
                'Lo único que queda es la analisis de una cadena fecha
                cevent.Value = DateTime.Parse(cevent.Value.ToString)
            End If
        End If
    End Sub
#End Region

#Region "Eventos de Menú"
    ''' <summary>
    ''' Only boxes with a nonzero screen part id react. With gDisplayPhrasesOnDoubleClick set, a
    ''' double-click opens the phrase window; otherwise notes are offered only for positive ids.
    ''' </summary>
    Private Sub swTextBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
        If Not intScreenPartId = 0 Then
            If gDisplayPhrasesOnDoubleClick Then
                'Se feteó la opción para desplegar los wordxphrases on double click
                swTextBox_Phrases(sender, e)
            Else
                If intScreenPartId > 0 Then ' Agregado para que podamos restringir las notas en el modo ChangeID y Next/Previous para los controles que no están enlazados a la Tabla que maneja la pantalla de acuerdo al ScreenId
                    swTextBox_Notes(sender, e)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the menu on every right-button release and empties it after showing, so the items
    ''' always reflect the current screen part id and gNotesMiscKey. Boxes with a nonzero id get
    ''' WorxPhrase, possibly Notes, a separator and the edit items; all other boxes get only Cut,
    ''' Copy, Paste and Undo.
    ''' </summary>
    Private Sub swTextBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If intScreenPartId <> 0 Then
            'Verifica si se presiono el boton derecho
            If e.Button = Windows.Forms.MouseButtons.Right Then
                If bSetWorxPhraseSender = True Then
                    ' Records this box in gWorxPhraseSender before the menu opens, as Enter does.
                    gWorxPhraseSender = Me
                End If
                'Agrega las opciones del manu cuando se presiona el boton derecho.

                'Agrego opción de WorxPhrases y cut, copy, paste
                If MyContextMenu.MenuItems.Count = 0 Then
                    MyContextMenu.MenuItems.Add("WorxPhrase", AddressOf swTextBox_Phrases)
                    ' Notes is added only when both gNotesMiscKey and the screen part id are
                    ' positive.
                    If Not gNotesMiscKey = 0 And gNotesMiscKey > 0 And intScreenPartId > 0 Then MyContextMenu.MenuItems.Add("Notes", AddressOf swTextBox_Notes)
                    MyContextMenu.MenuItems.Add("-")
                    MyContextMenu.MenuItems.Add("Cut", AddressOf swTextBox_Cut)
                    MyContextMenu.MenuItems.Add("Copy", AddressOf swTextBox_Copy)
                    MyContextMenu.MenuItems.Add("Paste", AddressOf swTextBox_Paste)
                    MyContextMenu.MenuItems.Add("Undo", AddressOf swTextBox_Undo)
                    ' Index 0 is always WorxPhrase at this point, so F9 is attached to it;
                    ' eventKeyUp also opens phrases on F9.
                    MyContextMenu.MenuItems(0).Shortcut = Shortcut.F9
                End If
                Dim p As New Point(e.X, e.Y)
                Dim screenPoint As Point = Me.PointToScreen(p)
                Dim formClientAreaPoint As Point = Me.PointToClient(screenPoint)

                MyContextMenu.Show(Me, formClientAreaPoint)

                ' Emptied after display so the next right-click rebuilds the list from scratch.
                MyContextMenu.MenuItems.Clear()
            End If
        Else
            'Verifica si se presiono el boton derecho
            If e.Button = Windows.Forms.MouseButtons.Right Then
                'Agrega las opciones del manu cuando se presiona el boton derecho.
                If MyContextMenu.MenuItems.Count = 0 Then
                    MyContextMenu.MenuItems.Add("Cut", AddressOf swTextBox_Cut)
                    MyContextMenu.MenuItems.Add("Copy", AddressOf swTextBox_Copy)
                    MyContextMenu.MenuItems.Add("Paste", AddressOf swTextBox_Paste)
                    MyContextMenu.MenuItems.Add("Undo", AddressOf swTextBox_Undo)
                End If
                Dim p As New Point(e.X, e.Y)
                Dim screenPoint As Point = Me.PointToScreen(p)
                Dim formClientAreaPoint As Point = Me.PointToClient(screenPoint)

                MyContextMenu.Show(Me, formClientAreaPoint)

                'Eliminamos las opciones para que puedan ser agregadas loas csuales  a otro campo,
                MyContextMenu.MenuItems.Clear()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets gWorxPhraseScreenPartId from this box, then shows the shared gWorxPhrase window, not
    ''' top-most and owned by gMdiWindowHandle; the id is assigned before Show is called.
    ''' </summary>
    Private Sub swTextBox_Phrases(ByVal sender As Object, ByVal e As System.EventArgs)

        gWorxPhrase.TopMost = False
        gWorxPhrase.Owner = gMdiWindowHandle
        gWorxPhraseScreenPartId = intScreenPartId
        gWorxPhrase.Show()
    End Sub
    Private Sub swTextBox_Notes(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' The four edit handlers pass straight to the TextBox methods; in MaskEdit mode the resulting
    ''' change is then reworked by TextChanged using whatever keyType the last key left.
    ''' </summary>
    Private Sub swTextBox_Cut(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Cut()
    End Sub
    Private Sub swTextBox_Copy(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Copy()
    End Sub
    Private Sub swTextBox_Paste(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Paste()
    End Sub
    Private Sub swTextBox_Undo(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Undo()
    End Sub
#End Region

#Region "Propiedades ValidText"

    ''' <summary>
    ''' Gates only the icon messages for rejected characters and for Validating's required check;
    ''' the Leave regex check and requiredFieldsCheck set their messages regardless, and rejected
    ''' input is rolled back either way.
    ''' </summary>
    Private m_ShowErrorIcon As Boolean
    <CategoryAttribute("Validation"), _
    DescriptionAttribute("Show error icon.")> _
    Public Property Z_Val_ShowErrorIcon() As Boolean
        Get
            Return m_ShowErrorIcon
        End Get
        Set(ByVal Value As Boolean)
            m_ShowErrorIcon = Value
        End Set
    End Property

    ''' <summary>
    ''' RegularExpression is checked only on Leave; every other mode except None acts on each
    ''' TextChanged, and MaskEdit also on KeyPress.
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

    ''' <summary>
    ''' Every mode except Custom selects one of the pattern strings at the end of the class; Custom
    ''' uses Z_Val_ValidText as the pattern.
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
    ''' Read as the allowed list in ValidCharacters, the forbidden list in InvalidCharacters and the
    ''' pattern in the Custom regex mode; Letters, Numbers and MaskEdit ignore it.
    ''' </summary>
    Private m_ValidText As String
    <CategoryAttribute("Validation"), _
    DescriptionAttribute("Tipo de texto permitido, texto no permitido, o la expresión regular a utlizar.")> _
    Public Property Z_Val_ValidText() As String
        Get
            Return m_ValidText
        End Get
        Set(ByVal Value As String)
            m_ValidText = Value
        End Set
    End Property

    Private m_MaskEdit As String
    <CategoryAttribute("Validation"), _
    RefreshProperties(RefreshProperties.All), _
    DescriptionAttribute("Mask. #:Numbers, A:Uppercase, a: lowercase, &&:Uppercase and lowercase, $:Uppercase, lowercase and Numbers. Other characthers are fixed in the mask.")> _
    Public Property Z_Val_MaskEdit() As String
        Get
            Return m_MaskEdit
        End Get
        Set(ByVal Value As String)
            m_MaskEdit = Value
            ' A non-empty mask switches the mode to MaskEdit, which builds the mask and writes it
            ' into Text at once; an empty mask leaves the mode as it was.
            If m_MaskEdit <> "" Then
                Z_Val_ValidationMode = ValidationModes.MaskEdit
            End If
        End Set
    End Property

    Private m_FieldReference As String
    <CategoryAttribute("Validation"), _
    DescriptionAttribute("Field name to validate. Field name will show in required error message icon.")> _
    Public Property Z_Val_FieldReference() As String
        Get
            Return m_FieldReference
        End Get
        Set(ByVal Value As String)
            m_FieldReference = Value
        End Set
    End Property

    Private m_Required As Boolean
    <CategoryAttribute("Validation"), _
    DescriptionAttribute("Sets the field as required for validation.")> _
    Public Property Z_Val_Required() As Boolean
        Get
            Return m_Required
        End Get
        Set(ByVal Value As Boolean)
            m_Required = Value
            ' Turning the flag on also turns CausesValidation on so that Validating is raised;
            ' turning it off leaves CausesValidation unchanged.
            If m_Required Then
                Me.CausesValidation = True
            End If
        End Set
    End Property

    Private m_RegExPattern As RegularExpressionModes
    <CategoryAttribute("Validation"), _
    DescriptionAttribute("Define el patrón de expresión regular a utilizar.")> _
    Public Property Z_Val_RegExPattern() As RegularExpressionModes
        Get
            Return m_RegExPattern
        End Get
        Set(ByVal Value As RegularExpressionModes)
            m_RegExPattern = Value
        End Set
    End Property

    Private m_ValidationMode As ValidationModes
    <CategoryAttribute("Validation"), _
    RefreshProperties(RefreshProperties.All), _
    DescriptionAttribute("Define el tipo de validation  a utilizar.")> _
    Public Property Z_Val_ValidationMode() As ValidationModes
        Get
            Return m_ValidationMode
        End Get
        Set(ByVal Value As ValidationModes)
            ' Switching to a character mode clears m_MaskEdit through the backing field, so the
            ' MaskEdit setter's own mode switch is not triggered; RegularExpression clears
            ' nothing.
            m_ValidationMode = Value
            Select Case m_ValidationMode
                Case ValidationModes.None
                    Me.m_ValidText = ""
                    Me.m_MaskEdit = ""
                Case ValidationModes.ValidCharacters
                    Me.m_MaskEdit = ""
                Case ValidationModes.InvalidCharacters
                    Me.m_MaskEdit = ""
                Case ValidationModes.Letters
                    Me.m_MaskEdit = ""
                Case ValidationModes.Numbers
                    Me.m_MaskEdit = ""
                Case ValidationModes.MaskEdit
                    If Z_Val_ValidationMode = ValidationModes.MaskEdit Then
                        If m_MaskEdit = "" Then
                            ' With no mask set, the literal text "Mask not set" becomes the
                            ' pattern; its "a" counts as a lowercase slot, so the box shows "M_sk
                            ' not set".
                            m_MaskEdit = "Mask not set"
                        End If

                        maskString = ""
                        maskValues = ""
                        Dim x As String(,)
                        x = getMask(Me.m_MaskEdit)

                        ' getMask returns an n by 2 array, so its Length is 2n and this loop runs
                        ' n times, once per pattern character; for "##/##" maskString becomes
                        ' "__/__" and maskValues "##/##".
                        For stringSize As Integer = 0 To CInt(x.Length / 2 - 1)
                            maskString = maskString & x(stringSize, 0)
                            maskValues = maskValues & x(stringSize, 1)
                        Next
                        ' Showing the blank mask raises TextChanged in MaskEdit mode; on a box's
                        ' first change that handler sets the text to maskString and starts
                        ' tracking it in maskText.
                        Me.Text = maskString
                    End If
            End Select
        End Set
    End Property
#End Region

#Region "Métodos para el Validtext"

#Region "Métodos Propios"

    ''' <summary>
    ''' Runs after every change of Text, including the ones it makes itself, so re-entry is
    ''' controlled by vexit, maskBool and firstTime. For the character modes it scans the whole text
    ''' and restores lastText if any character fails; for MaskEdit it merges the change into
    ''' maskText according to keyType. The final text normally ends up in lastText so the next
    ''' rollback has a target.
    ''' </summary>
    Private Sub eventTextChanged_validText(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        'Implementar el evento de cambio

        If vexit Then
            vexit = False
            Return
        End If

        ' On the second change in the box's life lastText takes that text, and thirdLoad makes the
        ' end of this same call skip its own lastText update once.
        If secondLoad Then      'Podrá tomar todos los valores de la masked
            lastText = Me.Text
            secondLoad = False
            thirdLoad = True
        End If

        ' The first change only arms secondLoad, so lastText is first captured on the second
        ' change.
        If firstLoad Then      'Previene la demora del Dispose-Load del Dispose
            secondLoad = True
            firstLoad = False
        End If

        ' Any change clears the required icon; the error icon is cleared here only in
        ' RegularExpression mode, where Leave sets it again if the text still fails.
        Me.erpShowRequired.SetError(Me, "")
        If m_ValidationMode = ValidationModes.RegularExpression Then Me.erpShowError.SetError(Me, "")

        Dim validCharBol As Boolean = False
        Dim tempBool As Boolean = True
        ' Collects each rejected character in text order, duplicates included, for showError.
        Dim error_char_coll As New Collection

        Select Case m_ValidationMode
            Case ValidationModes.ValidCharacters
                'Muestra si son validos los caracteres
                If firstTime Then
                    Dim charValid As String = Me.m_ValidText
                    validCharBol = False
                    If Not Me.Text = "" Then
                        firstTime = False                      'Capturar el primer string en un menú
                        Dim lastChar As String = Mid(Me.Text, Me.Text.Length, 1)
                        Dim x, y As Integer
                        For x = 0 To Me.Text.Length - 1        'Inicia la cadena completa, carrácter por carácter
                            For y = 0 To charValid.Length - 1       'Avanza la cadena de caraceteres de 1 bit hasta llegar al final
                                If Me.Text.Chars(x) = charValid.Chars(y) Then
                                    validCharBol = True
                                End If
                            Next
                            ' After the inner loop y always equals the list length, so a character
                            ' fails when no list character matched it, and with an empty list
                            ' every character fails. For allowed "ABC" and text "AxB", only "x" is
                            ' collected and the text goes back to lastText.
                            If y = charValid.Length And validCharBol = False Then            'Si el avance de la cadena de caraceteres llego al final, muestra error
                                tempBool = False
                                error_char_coll.Add(Me.Text.Chars(x))
                            End If
                            validCharBol = False
                        Next
                        If tempBool = False Then
                            If m_ShowErrorIcon Then Me.showError(error_char_coll)
                            ' The whole change is undone, so a paste with one bad character is
                            ' rejected entirely; the caret goes to the end of the restored text.
                            Me.Text = lastText
                            Me.SelectionStart = Me.Text.Length
                        Else
                            erpShowError.SetError(Me, "")
                        End If

                        firstTime = True
                    Else
                        erpShowError.SetError(Me, "")
                    End If
                    ' Runs after the nested change as well, so lastText ends as either the
                    ' accepted or the restored text.
                    lastText = Me.Text
                End If

            Case ValidationModes.InvalidCharacters
                'Muestra si son invalidos los caracteres, funciona como un ValidChararacters invertido
                If firstTime Then
                    Dim charInvalid As String = Me.m_ValidText
                    validCharBol = False
                    If Not Me.Text = "" Then
                        firstTime = False                      'Capturar el primer string en un menú
                        Dim lastChar As String = Mid(Me.Text, Me.Text.Length, 1)
                        Dim x, y As Integer
                        For x = 0 To Me.Text.Length - 1        'Inicia la cadena completa, carrácter por carácter
                            For y = 0 To charInvalid.Length - 1       'Avanza la cadena de caraceteres de 1 bit hasta llegar al final
                                If Me.Text.Chars(x) = charInvalid.Chars(y) Then
                                    validCharBol = True
                                End If
                            Next
                            ' Mirror of the ValidCharacters test: a character fails when it
                            ' matches any listed character. For forbidden "<>" and text "a<b", "<"
                            ' is collected and the text is restored.
                            If y = charInvalid.Length And validCharBol = True Then            'Si el avance de la cadena de caraceteres llego al final, muestra error
                                tempBool = False
                                error_char_coll.Add(Me.Text.Chars(x))
                            End If
                            validCharBol = False
                        Next
                        If tempBool = False Then
                            If m_ShowErrorIcon Then Me.showError(error_char_coll)
                            Me.Text = lastText
                            Me.SelectionStart = Me.Text.Length
                        Else
                            erpShowError.SetError(Me, "")
                        End If

                        firstTime = True
                    Else
                        erpShowError.SetError(Me, "")
                    End If
                    lastText = Me.Text
                End If

            Case ValidationModes.Letters
                'Controla los caracteres del alfabeto español
                If firstTime Then
                    ' The list holds Spanish letters in both cases, the accented vowels, Ñ and Ü,
                    ' plus space, comma, semicolon, period and apostrophe; digits fail.
                    Dim validLetters As String = "AÁBCDEÉFGHIÍJKLMNÑOÓPQRSTUÚÜVWXYZaábcdeéfghiíjklmnñoópqrstuúüvwxyz ,;.'"      'Letras permitidas, se puede agregar
                    validCharBol = False
                    If Not Me.Text = "" Then
                        firstTime = False                      'Capturar el primer string en un menú
                        Dim lastChar As String = Mid(Me.Text, Me.Text.Length, 1)
                        Dim x, y As Integer
                        For x = 0 To Me.Text.Length - 1        'Inicia la cadena completa, carrácter por carácter
                            For y = 0 To validLetters.Length - 1       'Avanza la cadena de caraceteres de 1 bit hasta llegar al final
                                If Me.Text.Chars(x) = validLetters.Chars(y) Then
                                    validCharBol = True
                                End If
                            Next
                            If y = validLetters.Length And validCharBol = False Then            'Si el avance de la cadena de caraceteres llego al final, muestra error
                                tempBool = False
                                error_char_coll.Add(Me.Text.Chars(x))
                            End If
                            validCharBol = False
                        Next
                        If tempBool = False Then
                            If m_ShowErrorIcon Then Me.showError(error_char_coll)
                            Me.Text = lastText
                            Me.SelectionStart = Me.Text.Length
                        Else
                            erpShowError.SetError(Me, "")
                        End If

                        firstTime = True
                    Else
                        erpShowError.SetError(Me, "")
                    End If
                    lastText = Me.Text
                End If

            Case ValidationModes.Numbers
                'Obligan a entralos números solamente
                If firstTime Then
                    ' Digits plus period and comma are allowed, so "1.234,5" passes while a minus
                    ' sign fails.
                    Dim validNumbers As String = "1234567890.,"
                    validCharBol = False
                    If Not Me.Text = "" Then
                        firstTime = False                      'Capturar el primer string en un menú
                        Dim lastChar As String = Mid(Me.Text, Me.Text.Length, 1)
                        Dim x, y As Integer
                        For x = 0 To Me.Text.Length - 1        'Inicia la cadena completa, carrácter por carácter
                            For y = 0 To validNumbers.Length - 1       'Avanza la cadena de caraceteres de 1 bit hasta llegar al final
                                If Me.Text.Chars(x) = validNumbers.Chars(y) Then
                                    validCharBol = True
                                End If
                            Next
                            If y = validNumbers.Length And validCharBol = False Then            'Si el avance de la cadena de caraceteres llego al final, muestra error
                                tempBool = False
                                error_char_coll.Add(Me.Text.Chars(x))
                            End If
                            validCharBol = False
                        Next
                        If tempBool = False Then
                            If m_ShowErrorIcon Then Me.showError(error_char_coll)
                            Me.Text = lastText
                            Me.SelectionStart = Me.Text.Length
                        Else
                            erpShowError.SetError(Me, "")
                        End If

                        firstTime = True
                    Else
                        erpShowError.SetError(Me, "")
                    End If
                    lastText = Me.Text
                End If

            Case ValidationModes.MaskEdit
                'Obliga a llenar el campo con un carácter específico

                'Variable que controla el bucle de la masked
                If maskBool Then
                    maskBool = False
                    Return
                End If

                ' The first change after the mask is set replaces whatever text is present with
                ' the blank mask and starts maskText from it.
                If firstTime Then      'Guarda el texto inicial en la variable local
                    Me.Text = maskString
                    maskText = maskString
                    firstTime = False
                Else                   'Control para el inicio del texto
                    If Not Me.Text = "" Then
                        ' The caret sits just after a typed character, so one less gives that
                        ' character's index.
                        Dim selectionPos As Integer = Me.SelectionStart - 1            'Var de control de cursor
                        ' Clamped to 0 at the start, except after a deletion, whose "_" then goes
                        ' in at index 0.
                        If selectionPos < 0 And keyType <> "BackSP" Then selectionPos = 0
                        Select Case keyType
                            ' Rebuilds a full-length text after Backspace or Delete in two passes:
                            ' first the missing characters come back as "_" at the caret, then
                            ' each position is checked against the mask and lastText.
                            Case "BackSP"                                              ' Control de la barra de espaciadora
                                Dim oldText As String = ""                             ' Variable local de control
                                Dim newText As String = ""
                                Dim totalLen As Integer = 0
                                Dim lastTextPos As Integer = 0
                                ' The loop runs to maskString.Length inclusive because inserting
                                ' blanks moves x past the slots it filled. Example: mask "__/__"
                                ' and text "12/34"; Backspace after "3" leaves "12/4" with the
                                ' caret at 3, the blank goes in at index 3, and newText is
                                ' "12/_4".
                                For x As Integer = 0 To maskString.Length             'Agrega los caracteres de control demás enter el carácter anterior al actual
                                    If x = selectionPos + 1 Then
                                        ' Inserts one "_" for each character the deletion removed,
                                        ' which is how much shorter the text now is than the mask.
                                        For y As Integer = 0 To maskString.Length - Me.Text.Length - 1
                                            newText = newText + "_"
                                            x = x + 1
                                        Next
                                    Else
                                        newText = newText + CStr(Me.Text.Chars(totalLen))
                                        totalLen = totalLen + 1
                                    End If
                                Next
                                totalLen = 0
                                ' Keeps a character where it equals the mask character or the
                                ' character lastText had at the same position; otherwise the mask
                                ' character comes back. With lastText "12/34", "12/_4" stays
                                ' "12/_4". All three counters advance together on every pass.
                                For x As Integer = 0 To maskString.Length - 1            'Agrega los caracteres de la mask en orden
                                    If newText.Chars(totalLen) = maskString.Chars(x) Then
                                        oldText = oldText & maskString.Chars(x)
                                        totalLen = totalLen + 1
                                        lastTextPos = lastTextPos + 1
                                    Else
                                        ' When lastText is shorter than the mask, the remaining
                                        ' positions take the mask character.
                                        If totalLen < newText.Length And lastTextPos < lastText.Length Then
                                            If newText.Chars(totalLen) = lastText.Chars(lastTextPos) Then
                                                oldText = oldText & CStr(lastText.Chars(lastTextPos))
                                                totalLen = totalLen + 1
                                                lastTextPos = lastTextPos + 1
                                            Else
                                                oldText = oldText & CStr(maskString.Chars(x))
                                                totalLen = totalLen + 1
                                                lastTextPos = lastTextPos + 1
                                            End If
                                        Else
                                            oldText = oldText & CStr(maskString.Chars(x))
                                            totalLen = totalLen + 1
                                            lastTextPos = lastTextPos + 1
                                        End If

                                    End If
                                Next

                                vexit = True                                           'Controla el error de la lectura siguiente
                                keyType = "Nothing"
                                lastText = CStr(oldText)
                                maskText = CStr(oldText)
                                Me.Text = CStr(oldText)
                                ' The caret goes to the first blank just inserted, index 3 in the
                                ' example above; the Return then skips the filled-slot check and
                                ' the final lastText update, since lastText was set just above.
                                Me.SelectionStart = selectionPos + 1
                                Return
                            Case "Other"                                               'Ingresó un caracter, IN:MaskValues-MaskValues
                                ' A character typed past the last mask position is dropped by
                                ' writing maskText back and leaving the caret after it.
                                If selectionPos >= maskString.Length Then              'Controla cuando entran más de los caracteres posibles
                                    maskBool = True
                                    Me.Text = maskText
                                    Me.Select(selectionPos + 1, 0)
                                Else
                                    ' The typed character sits at selectionPos in the lengthened
                                    ' text; the Char is widened to a one-character String.
                                    Dim testByte As String = Me.Text.Chars(selectionPos)
                                    ' Skips literal mask characters up to the next "_" slot,
                                    ' stopping at the last index. Example: mask "__/__" and
                                    ' maskText "12/__"; typing "3" after "2" gives "123/__" and
                                    ' selectionPos 2, which moves past "/" to 3.
                                    Do While Not maskString.Chars(selectionPos) = "_" And selectionPos < maskString.Length - 1      'Patron para insertar el carácter en el hueco de la máscara
                                        selectionPos = selectionPos + 1
                                    Loop
                                    ' Only a slot type reaches the check below; a literal at the
                                    ' reached index means no slot was left, and the text is
                                    ' restored with the caret after it.
                                    If maskValues.Chars(selectionPos) = "#" Or _
                                    maskValues.Chars(selectionPos) = "A" Or _
                                    maskValues.Chars(selectionPos) = "a" Or _
                                    maskValues.Chars(selectionPos) = "&" Or _
                                    maskValues.Chars(selectionPos) = "$" Then          'Controla el tipo que se admite en el dato

                                        ' # takes NUMBERS, A the entries of LETTERS, a their
                                        ' lower-case forms, & either case and $ either case or a
                                        ' digit; the accented capitals and Ñ come from LETTERS.
                                        Select Case maskValues.Chars(selectionPos)     'Control de validación del tipo
                                            Case "#"c
                                                For x As Integer = 0 To NUMBERS.Length - 1
                                                    If testByte = NUMBERS.Chars(x) Then
                                                        validCharBool = True
                                                        Exit For
                                                    End If
                                                Next
                                            Case "A"c
                                                For x As Integer = 0 To LETTERS.Length - 1
                                                    If testByte = LETTERS.Chars(x) Then
                                                        validCharBool = True
                                                        Exit For
                                                    End If
                                                Next
                                            Case "a"c
                                                Dim y As String
                                                For x As Integer = 0 To LETTERS.Length - 1
                                                    y = LETTERS.Chars(x)
                                                    ' String.ToLower uses the current culture, so "Ñ"
                                                    ' gives "ñ".
                                                    If testByte = y.ToLower Then
                                                        validCharBool = True
                                                        Exit For
                                                    End If
                                                Next
                                            Case "&"c
                                                Dim y As String
                                                For x As Integer = 0 To LETTERS.Length - 1
                                                    y = LETTERS.Chars(x)
                                                    If testByte = y.ToLower Or testByte = LETTERS.Chars(x) Then
                                                        validCharBool = True
                                                        Exit For
                                                    End If
                                                Next
                                            Case "$"c
                                                Dim y As String
                                                For x As Integer = 0 To LETTERS.Length - 1
                                                    y = LETTERS.Chars(x)
                                                    If testByte = y.ToLower Or testByte = LETTERS.Chars(x) Then
                                                        validCharBool = True
                                                        Exit For
                                                    End If
                                                Next
                                                If Not validCharBool Then
                                                    For x As Integer = 0 To NUMBERS.Length - 1
                                                        If testByte = NUMBERS.Chars(x) Then
                                                            validCharBool = True
                                                            Exit For
                                                        End If
                                                    Next
                                                End If
                                        End Select

                                        ' The accepted character replaces the mask slot in
                                        ' maskText, so the length stays that of the mask; with "3"
                                        ' at index 3, "12/__" becomes "12/3_" and the caret moves
                                        ' to 4.
                                        If validCharBool Then                          'Actualiza el string siguiente
                                            Dim newText As String = ""
                                            For x As Integer = 0 To maskString.Length - 1
                                                If x = selectionPos Then
                                                    newText = newText & testByte
                                                Else
                                                    If x < maskText.Length Then
                                                        newText = newText & CStr(maskText.Chars(x))
                                                    End If
                                                End If
                                            Next
                                            maskText = newText
                                            maskBool = True
                                            Me.Text = maskText
                                            Me.Select(selectionPos + 1, 0)
                                            validCharBool = False
                                        Else
                                            ' A character of the wrong type restores maskText and
                                            ' leaves the caret on the slot it was aimed at.
                                            maskBool = True
                                            Me.Text = maskText
                                            Me.Select(selectionPos, 0)
                                        End If

                                    Else
                                        maskBool = True
                                        Me.Text = maskText
                                        Me.Select(selectionPos + 1, 0)
                                    End If
                                End If
                            Case Else
                                ' Changes with no key recorded, such as bound values or
                                ' ValidText_obtieneValor, are taken as they are into lastText and
                                ' maskText.
                                lastText = Me.Text

                                If keyType = "Nothing" Or keyType Is Nothing Then
                                    maskText = Me.Text
                                    Return
                                End If
                                'Cuando se presione el backspace, el string concatenado ya no sirve
                                maskBool = True
                                Me.Text = maskText
                                If selectionPos >= 0 Then
                                    Me.Select(selectionPos + 1, 0)
                                Else
                                    Me.Select(0, 0)
                                End If
                        End Select
                        ' Resetting keyType means a later change made by code is not treated as a
                        ' keystroke.
                        keyType = "Nothing"
                    End If
                End If
                ' A text with no "_" left counts as complete, every slot filled.
                Dim tempBoolMask As Boolean = True                                      'Control para activar el ValidText si tiene texto
                For x As Integer = 0 To Me.Text.Length - 1
                    If Me.Text.Chars(x) = "_" Then
                        tempBoolMask = False
                    End If
                Next
                If tempBoolMask Then
                    erpShowRequired.SetError(Me, "")
                End If
                ' An emptied text skips the key handling above and gets the blank mask back here.
                If Me.Text = "" Then
                    Me.ValidText_limpiaMaskEdit()
                End If
        End Select

        ' Only the second change in the box's life keeps the lastText captured at the top; every
        ' other change records the final text as the next rollback target.
        If thirdLoad Then               'Debe quitarlo la primera vez que cargue el load del form
            thirdLoad = False
        Else
            lastText = Me.Text
        End If
    End Sub

    ''' <summary>
    ''' Returns a pattern-length by 2 array: column 0 is the display character, "_" for a slot and
    ''' the literal itself otherwise, and column 1 is the slot type or the same literal. The pattern
    ''' "a-9" gives "_-9" and "a-9", since only #, A, a, &amp; and $ are slots.
    ''' </summary>
    Private Function getMask(ByVal p_Pattern As String) As String(,)

        Dim maskArray(p_Pattern.Length - 1, 1) As String
        Dim tempChar As Char

        For x As Integer = 0 To p_Pattern.Length - 1
            If p_Pattern.Chars(x) = "#" Or _
            p_Pattern.Chars(x) = "A" Or _
            p_Pattern.Chars(x) = "a" Or _
            p_Pattern.Chars(x) = "&" Or _
            p_Pattern.Chars(x) = "$" Then
                tempChar = p_Pattern.Chars(x)
                If tempChar = "#"c Then
                    maskArray(x, 1) = "#"
                Else
                    If tempChar = "A"c Then
                        maskArray(x, 1) = "A"
                    Else
                        If tempChar = "a"c Then
                            maskArray(x, 1) = "a"
                        Else
                            If tempChar = "&"c Then
                                maskArray(x, 1) = "&"
                            Else
                                If tempChar = "$"c Then
                                    maskArray(x, 1) = "$"
                                End If
                            End If
                        End If
                    End If
                End If
                maskArray(x, 0) = "_"
            Else
                maskArray(x, 0) = p_Pattern.Chars(x)
                maskArray(x, 1) = p_Pattern.Chars(x)
            End If
        Next
        Return (maskArray)
    End Function

    ''' <summary>
    ''' Runs before the typed character is inserted, so keyType is already set when the resulting
    ''' TextChanged runs.
    ''' </summary>
    Public Sub eventKeyPress_validText(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        'Si está apretando la tecla
        Dim thisChar As Char = e.KeyChar
        If thisChar = ChrW(Keys.Back) Then
            keyType = "BackSP"
        Else
            keyType = "Other"
        End If

        If m_ValidationMode = ValidationModes.MaskEdit Then
            ' An empty masked box gets the blank mask before the character goes in, so the
            ' character lands inside a mask.
            If Me.Text = "" Then
                Me.Text = maskString
            End If
        End If
    End Sub

    Public Sub eventKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' By KeyUp the change of a Delete that KeyDown marked has been handled, so the mark is
        ' cleared and a later change by code is not taken for a deletion.
        If e.KeyCode = Keys.Delete Then
            keyType = "Nothing"
        End If
        ' F9 opens the phrase window only for boxes with a nonzero screen part id, the same boxes
        ' that get the WorxPhrase menu item.
        If e.KeyCode = Keys.F9 Then
            If Not intScreenPartId = 0 Then
                swTextBox_Phrases(sender, e)
            End If
        End If
    End Sub

    Public Sub eventKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' The Delete key raises KeyDown but no KeyPress, so it is classified here.
        If e.KeyCode = Keys.Delete Then
            keyType = "BackSP"
        End If
    End Sub

    ''' <summary>
    ''' Repeats the assignment until Text reads back as the blank mask, because the TextChanged
    ''' handler run by each assignment may rewrite the text again; the loop ends once the handler
    ''' leaves it unchanged. Outside MaskEdit it does nothing.
    ''' </summary>
    Public Sub ValidText_limpiaMaskEdit()
        If m_ValidationMode = ValidationModes.MaskEdit Then
            While Not Me.Text = maskString
                Me.Text = maskString
            End While
        End If
    End Sub

    ''' <summary>
    ''' Loads a value into a masked box through the same repeat-until-stable assignment; when no key
    ''' is pending, TextChanged takes it into maskText unchanged. Outside MaskEdit the value is
    ''' ignored.
    ''' </summary>
    Public Sub ValidText_obtieneValor(ByVal p_strValor As String)
        If m_ValidationMode = ValidationModes.MaskEdit Then
            ' An empty value is shown as the blank mask, which is what an emptied box gets back.
            If p_strValor = "" Then p_strValor = maskString
            While Not Me.Text = p_strValor
                Me.Text = p_strValor
            End While
        End If
    End Sub

    ''' <summary>
    ''' Raised only while CausesValidation is on, which Z_Val_Required turns on. Cancelling keeps
    ''' focus in the box until the field is filled; isRequired set to 1 skips the whole check.
    ''' </summary>
    Public Sub eventValidating_validText(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Validating
        'Validar que el campo este lleno
        If m_Required = True And isRequired = 0 Then
            Select Case m_ValidationMode
                Case ValidationModes.MaskEdit
                    Dim hasError As Boolean = False
                    ' An unfilled mask still holds "_" slots, so one "_" in the text counts as
                    ' missing input. A shorter bound value with no "_" passes.
                    If Not Me.Text = "" Then
                        For x As Integer = 0 To Me.Text.Length - 1
                            If Me.Text.Chars(x) = "_" Then
                                hasError = True
                                Exit For
                            End If
                        Next
                    End If
                    If hasError Then
                        'el campo no está lleno - MostrarInfo
                        e.Cancel = True
                        If m_ShowErrorIcon Then
                            erpShowError.SetError(Me, "")
                            erpShowRequired.SetError(Me, "Field " + Me.m_FieldReference + " is required!")
                        End If
                    End If
                ' In every other mode only an empty text counts as missing; spaces count as
                ' content.
                Case Else
                    If Me.Text = "" Then
                        'el campo no está lleno - MostrarInfo
                        e.Cancel = True
                        If m_ShowErrorIcon Then
                            erpShowError.SetError(Me, "")
                            erpShowRequired.SetError(Me, "Field " + Me.m_FieldReference + " is required!")
                        End If
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Clears the required icon once validation passes; the error icon is left to the handlers that
    ''' set it.
    ''' </summary>
    Public Sub eventValidated_validText(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Validated
        erpShowRequired.SetError(Me, "")
    End Sub

    ''' <summary>
    ''' Places the caret on the first "_" so typing starts at the first open slot; if there is none,
    ''' the loop leaves i at the text length and the caret goes to the end. For "12/__" the caret
    ''' goes to 3.
    ''' </summary>
    Public Sub eventoEnter_validText(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        'Poner el foco donde zacate diga...
        gLastControl = Me
        If bSetWorxPhraseSender = True Then
            gWorxPhraseSender = Me
        End If
        Dim i As Integer
        For i = 0 To Me.Text.Length - 1
            If Me.Text.Chars(i) = "_" Then
                Exit For
            End If
        Next
        Me.SelectionStart = i
    End Sub

    ''' <summary>
    ''' Formats the rejected characters for the error icon. With several, each is quoted and
    ''' comma-joined and the trailing comma removed: "'x', 'y', " trims to nine characters and
    ''' Remove(8, 1) drops the comma, giving "Characters ('x', 'y') are not allowed!". A single
    ''' character is read as item 1, since Collection is one-based.
    ''' </summary>
    Private Sub showError(ByVal pInvalidCharacters As Collection)

        Dim strErrores As String
        If pInvalidCharacters.Count > 1 Then
            strErrores = ""
            For Each s As String In pInvalidCharacters
                strErrores = strErrores & "'" & s & "', "
            Next
            erpShowError.SetError(Me, "Characters (" & strErrores.Trim.Remove(strErrores.Length - 2, 1) & ") are not allowed!")
        Else
            erpShowError.SetError(Me, "Character ('" & CStr(pInvalidCharacters(1)) & "') is not allowed!")
        End If

    End Sub

    ''' <summary>
    ''' Sets the required message regardless of Z_Val_ShowErrorIcon; requiredFieldsCheck is its only
    ''' caller.
    ''' </summary>
    Private Sub muestraRequired()
        erpShowError.SetError(Me, "")
        erpShowRequired.SetError(Me, "Field " + Me.m_FieldReference + " is Required!")
    End Sub

    ''' <summary>
    ''' Walks the form's children and three levels below them, from the last control to the first,
    ''' and for each swTextBox sets isRequired to 1 and clears both icons, so Validating skips the
    ''' required check until the form's Load handler resets isRequired. Boxes nested deeper than
    ''' that are not reached.
    ''' </summary>
    Public Shared Sub cancelrequiredFieldsCheck(ByVal pForm As Form)
        For x As Integer = pForm.Controls.Count - 1 To 0 Step -1
            If TypeOf pForm.Controls.Item(x) Is swTextBox Then
                CType(pForm.Controls.Item(x), swTextBox).isRequired = 1
                CType(pForm.Controls.Item(x), swTextBox).erpShowError.SetError(CType(pForm.Controls.Item(x), swTextBox), "")
                CType(pForm.Controls.Item(x), swTextBox).erpShowRequired.SetError(CType(pForm.Controls.Item(x), swTextBox), "")
            End If
            For x1 As Integer = pForm.Controls.Item(x).Controls.Count - 1 To 0 Step -1
                If TypeOf pForm.Controls.Item(x).Controls.Item(x1) Is swTextBox Then
                    CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).isRequired = 1
                    CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).erpShowError.SetError(CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox), "")
                    CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).erpShowRequired.SetError(CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox), "")
                End If
                For x2 As Integer = pForm.Controls.Item(x).Controls.Item(x1).Controls.Count - 1 To 0 Step -1
                    If TypeOf pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2) Is swTextBox Then
                        CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).isRequired = 1
                        CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).erpShowError.SetError(CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox), "")
                        CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).erpShowRequired.SetError(CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox), "")
                    End If
                    For x3 As Integer = pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Count - 1 To 0 Step -1    'Probar con tres niveles de controles dentro de otros
                        If TypeOf pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3) Is swTextBox Then
                            CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).isRequired = 1
                            CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).erpShowError.SetError(CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox), "")
                            CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).erpShowRequired.SetError(CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox), "")
                        End If
                    Next
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Checks every required swTextBox on the same four levels: an empty text fails, and a masked
    ''' one also fails while any "_" remains. Each failing box gets the required message and the
    ''' walk continues, so all of them are marked at once; the result is True only when none failed.
    ''' </summary>
    Public Shared Function requiredFieldsCheck(ByVal pForm As Form) As Boolean
        Dim hasError As Boolean = False
        For x As Integer = pForm.Controls.Count - 1 To 0 Step -1
            If TypeOf pForm.Controls.Item(x) Is swTextBox Then
                If CType(pForm.Controls.Item(x), swTextBox).Text = "" And CType(pForm.Controls.Item(x), swTextBox).Z_Val_Required Then
                    CType(pForm.Controls.Item(x), swTextBox).muestraRequired()
                    hasError = True
                End If
                If CType(pForm.Controls.Item(x), swTextBox).m_ValidationMode = ValidationModes.MaskEdit And CType(pForm.Controls.Item(x), swTextBox).Z_Val_Required Then
                    If Not CType(pForm.Controls.Item(x), swTextBox).Text = "" Then
                        For x1 As Integer = 0 To CType(pForm.Controls.Item(x), swTextBox).Text.Length - 1
                            If CType(pForm.Controls.Item(x), swTextBox).Text.Chars(x1) = "_" Then
                                CType(pForm.Controls.Item(x), swTextBox).muestraRequired()
                                hasError = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
            For x1 As Integer = pForm.Controls.Item(x).Controls.Count - 1 To 0 Step -1
                If TypeOf pForm.Controls.Item(x).Controls.Item(x1) Is swTextBox Then
                    If CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).Text = "" And CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).Z_Val_Required Then
                        CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).muestraRequired()
                        hasError = True
                    End If
                    If CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).m_ValidationMode = ValidationModes.MaskEdit And CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).Z_Val_Required Then
                        If Not CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).Text = "" Then
                            For x13 As Integer = 0 To CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).Text.Length - 1
                                If CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).Text.Chars(x13) = "_" Then
                                    CType(pForm.Controls.Item(x).Controls.Item(x1), swTextBox).muestraRequired()
                                    hasError = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
                For x2 As Integer = pForm.Controls.Item(x).Controls.Item(x1).Controls.Count - 1 To 0 Step -1
                    If TypeOf pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2) Is swTextBox Then
                        If CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).Text = "" And CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).Z_Val_Required Then
                            CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).muestraRequired()
                            hasError = True
                        End If
                        If CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).m_ValidationMode = ValidationModes.MaskEdit And CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).Z_Val_Required Then
                            If Not CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).Text = "" Then
                                For x12 As Integer = 0 To CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).Text.Length - 1
                                    If CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).Text.Chars(x12) = "_" Then
                                        CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2), swTextBox).muestraRequired()
                                        hasError = True
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                    End If
                    For x3 As Integer = pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Count - 1 To 0 Step -1 'Probar con tres niveles de controles dentro de otros
                        If TypeOf pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3) Is swTextBox Then
                            If CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).Text = "" And CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).Z_Val_Required Then
                                CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).muestraRequired()
                                hasError = True
                            End If
                            If CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).m_ValidationMode = ValidationModes.MaskEdit And CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).Z_Val_Required Then
                                If Not CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).Text = "" Then
                                    For x13 As Integer = 0 To CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).Text.Length - 1
                                        If CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).Text.Chars(x13) = "_" Then
                                            CType(pForm.Controls.Item(x).Controls.Item(x1).Controls.Item(x2).Controls.Item(x3), swTextBox).muestraRequired()
                                            hasError = True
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
        If hasError Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' On leaving a box that has text in RegularExpression mode, the chosen pattern is tested once;
    ''' a failure sets an error message, reselects the box and highlights all its text. In every
    ''' other case the error icon is cleared, except Custom with no pattern, which returns and
    ''' leaves any earlier message in place.
    ''' </summary>
    Private Sub eventoLeave_validText(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        'Cuando se sale del textbox, chequea la validación
        If Not Me.Text = "" Then
            If m_ValidationMode = ValidationModes.RegularExpression Then
                Dim pattern As String
                Dim nombreExpr As String
                Select Case m_RegExPattern
                    Case RegularExpressionModes.Custom
                        If m_ValidText = "" Then
                            Return
                        End If
                        pattern = m_ValidText
                    Case RegularExpressionModes.Email
                        pattern = EMAIL
                        nombreExpr = "Email address"
                    Case RegularExpressionModes.Url
                        pattern = URL
                        nombreExpr = "URL"
                    Case RegularExpressionModes.IP
                        pattern = IP
                        nombreExpr = "IP"
                    Case RegularExpressionModes.Dates
                        pattern = DATEC
                        nombreExpr = "Date"
                    Case RegularExpressionModes.Zip
                        pattern = ZIP
                        nombreExpr = "Zip code"
                End Select
                ' IsMatch succeeds on a match anywhere in the text unless the pattern is anchored;
                ' of the built-in patterns only Email, Url and IP start with "^".
                If Not System.Text.RegularExpressions.Regex.IsMatch(Me.Text, pattern) Then
                    If m_RegExPattern = RegularExpressionModes.Custom Then
                        ' Custom failures get a generic message, since nombreExpr is only set for
                        ' the named patterns.
                        erpShowError.SetError(Me, "The entered value does not have" & Chr(13) & "a valid format for the field.")
                    Else
                        erpShowError.SetError(Me, "The entered value does not have" & Chr(13) & "a valid format for " & nombreExpr & ".")
                    End If
                    Me.Select()
                    Me.SelectAll()
                Else
                    erpShowError.SetError(Me, "")
                End If
            Else
                erpShowError.SetError(Me, "")
            End If
        Else
            erpShowError.SetError(Me, "")
        End If
    End Sub

    ''' <summary>
    ''' The box is on its form by the time its handle is made, before the form loads.
    ''' </summary>
    Private Sub eventHandleCreated_ValidText(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleCreated
        miForm = Me.FindForm()
    End Sub

    ''' <summary>
    ''' Runs for the form found at HandleCreated and re-arms the required check that
    ''' cancelrequiredFieldsCheck switched off.
    ''' </summary>
    Private Sub eventLoad_ValidTextForm(ByVal sender As Object, ByVal e As System.EventArgs) Handles miForm.Load
        If isRequired = 1 Then
            isRequired = 0
        End If
    End Sub

#End Region


#End Region
    ''' <summary>
    ''' Upper-case Spanish alphabet with the accented vowels, Ñ and Ü; the a, &amp; and $ slots
    ''' reach lower case by calling ToLower on each entry.
    ''' </summary>
    Private LETTERS As String = "AÁBCDEÉFGHIÍJKLMNÑOÓPQRSTUÚÜVWXYZ"
    ''' <summary>
    ''' Digits for the # and $ slots; unlike the Numbers mode list, period and comma are not
    ''' included.
    ''' </summary>
    Private NUMBERS As String = "1234567890"
    ''' <summary>
    ''' Anchored at both ends: a local part of word characters, hyphens and periods, then "@", then
    ''' either a bracketed run of three numeric groups or dot-ended domain labels, and finally 2 to
    ''' 4 letters or 1 to 3 digits with an optional closing bracket.
    ''' </summary>
    Private EMAIL As String = "^([\w-\.]+)@((\[[0-9]{1,3}\." & _
                    "[0-9]{1,3}\.[0-9]{1,3}\.)|(([\w-]+\.)+))([a-zA-Z]" & _
                    "{2,4}|[0-9]{1,3})(\]?)$"
    ''' <summary>
    ''' Four dot-separated values from 0 to 255, anchored at both ends. The trailing (?x) turns on
    ''' whitespace-ignoring mode, so the final space is not matched.
    ''' </summary>
    Private IP As String = "^(?<First>[01]?\d\d?|2[0-4]\d|25[0-5])\.(?<Second>" & _
                "[01]?\d\d?|2[0-4]\d|25[0-5])\.(?<Third>[01]?\d\d?|" & _
                "2[0-4]\d|25[0-5])\.(?<Fourth>[01]?\d\d?|2[0-4]\d" & _
                "|25[0-5])$(?x) "

    ''' <summary>
    ''' Anchored only at the start: a scheme of word characters, "://", a host, an optional ":port"
    ''' and a required "/", so text with no slash after the host fails and anything after that slash
    ''' is accepted.
    ''' </summary>
    Private URL As String = "^(?<proto>\w+)://[^/]+?(?<port>:\d+)?/"

    ''' <summary>
    ''' Month and day take one or two digits and the year four or two, with no range check, so
    ''' "13/45/99" passes; since it is not anchored, a matching date inside longer text also passes.
    ''' </summary>
    Private DATEC As String = _
        "(?<Month>\d{1,2})/(?<Day>\d{1,2})/(?<Year>(?:\d{4}|\d{2}))(?x)"
    ''' <summary>
    ''' Requires five digits, a hyphen and four digits; since it is not anchored, a bare five-digit
    ''' code fails while longer text containing the full form passes.
    ''' </summary>
    Private ZIP As String = "(?<Zip>\d{5})-(?<Sub>\d{4})(?x)"

End Class
