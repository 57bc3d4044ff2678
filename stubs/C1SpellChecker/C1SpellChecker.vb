' Stand-in for the ComponentOne spell checker (C1.Win.C1SpellChecker), which no registry here
' serves. It has only the members that swTextBox calls, and checks words against plain word lists,
' one word a line.

Namespace C1.Win.C1SpellChecker

    ''' <summary>
    ''' A word list kept in a file, one word a line. A missing file is an empty list.
    ''' </summary>
    Public Class SpellDictionary
        Public Property FileName As String = ""

        Public Function Contains(ByVal word As String) As Boolean
            If FileName = "" OrElse Not File.Exists(FileName) Then Return False
            For Each line As String In File.ReadAllLines(FileName)
                If String.Equals(line.Trim(), word, StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function
    End Class

    Public Class ContextMenuEventArgs
        Inherits EventArgs

        Public Sub New(ByVal menu As ContextMenuStrip)
            Me.Menu = menu
        End Sub

        Public ReadOnly Property Menu As ContextMenuStrip
    End Class

    ''' <summary>
    ''' While a box is active, a right-click on it builds a menu that offers to add the word at the
    ''' caret to the user dictionary when neither dictionary holds it. The menu goes through
    ''' ContextMenuCreated before it shows, and shows in place of the box's own ContextMenuStrip.
    ''' </summary>
    Public Class C1SpellChecker
        Public ReadOnly Property MainDictionary As New SpellDictionary
        Public ReadOnly Property UserDictionary As New SpellDictionary With {
            .FileName = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "UserDictionary.txt")}

        Public Event DictionaryChanged(ByVal sender As Object, ByVal e As EventArgs)
        Public Event ContextMenuCreated(ByVal sender As Object, ByVal e As ContextMenuEventArgs)

        Public Sub SetActiveSpellChecking(ByVal box As TextBoxBase, ByVal active As Boolean)
            RemoveHandler box.MouseDown, AddressOf BoxMouseDown
            If active Then AddHandler box.MouseDown, AddressOf BoxMouseDown
        End Sub

        Private Sub BoxMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
            If e.Button <> MouseButtons.Right Then Exit Sub
            Dim box As TextBoxBase = CType(sender, TextBoxBase)
            Dim menu As New ContextMenuStrip
            Dim word As String = WordAt(box.Text, box.SelectionStart)
            If word <> "" AndAlso Not MainDictionary.Contains(word) AndAlso Not UserDictionary.Contains(word) Then
                menu.Items.Add("Add '" & word & "' to Dictionary", Nothing, Sub() AddWord(word))
            End If
            RaiseEvent ContextMenuCreated(Me, New ContextMenuEventArgs(menu))
            ' The box's own ContextMenuStrip stays away while this menu shows, so it doesn't open too.
            Dim boxMenu As ContextMenuStrip = box.ContextMenuStrip
            box.ContextMenuStrip = Nothing
            AddHandler menu.Closed, Sub() box.ContextMenuStrip = boxMenu
            menu.Show(box, e.Location)
        End Sub

        Private Sub AddWord(ByVal word As String)
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(UserDictionary.FileName)))
            File.AppendAllText(UserDictionary.FileName, word & Environment.NewLine)
            RaiseEvent DictionaryChanged(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' The run of letters and apostrophes around the position.
        ''' </summary>
        Private Shared Function WordAt(ByVal text As String, ByVal position As Integer) As String
            Dim first As Integer = position
            Dim last As Integer = position
            While first > 0 AndAlso IsWordCharacter(text(first - 1))
                first -= 1
            End While
            While last < text.Length AndAlso IsWordCharacter(text(last))
                last += 1
            End While
            Return text.Substring(first, last - first).Trim("'"c)
        End Function

        Private Shared Function IsWordCharacter(ByVal c As Char) As Boolean
            Return Char.IsLetter(c) Or c = "'"c
        End Function
    End Class

End Namespace
