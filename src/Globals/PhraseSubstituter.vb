Imports System.Text.RegularExpressions

Namespace Global.Melralin.Solutions.Globals

    ''' <summary>
    ''' Asks for a text for each ##tag## in a phrase. OK puts the phrase, with every tag replaced by
    ''' its text, into gTempString1; Cancel leaves gTempString1 as it was.
    ''' </summary>
    Public Class PhraseSubstituter
        Inherits Form

        Private ReadOnly phrase As String
        Private ReadOnly tagBoxes As New Dictionary(Of String, TextBox)

        Public Sub New(ByVal phrase As String, ByVal caption As String)
            Me.phrase = phrase
            Text = caption
            FormBorderStyle = FormBorderStyle.FixedDialog
            Dim top As Integer = 12
            ' The lazy pattern splits "##a## and ##b##" into two tags, a and b. The dictionary key
            ' is the whole match with its hashes, so a tag that repeats gets only one label and
            ' one box.
            For Each tag As Match In Regex.Matches(phrase, "##(.+?)##")
                If tagBoxes.ContainsKey(tag.Value) Then Continue For
                Controls.Add(New Label With {.Text = tag.Groups(1).Value, .Location = New Point(12, top + 3), .AutoSize = True})
                Dim box As New TextBox With {.Name = tag.Groups(1).Value, .Location = New Point(120, top), .Width = 200}
                Controls.Add(box)
                tagBoxes.Add(tag.Value, box)
                top += 30
            Next
            Dim okButton As New Button With {.Text = "OK", .Location = New Point(164, top + 6)}
            ' Cancel closes the dialog through its own DialogResult without running OkClicked. OK
            ' has none and closes only when OkClicked sets the form's DialogResult.
            Dim cancelButton As New Button With {.Text = "Cancel", .Location = New Point(245, top + 6), .DialogResult = DialogResult.Cancel}
            AddHandler okButton.Click, AddressOf OkClicked
            Controls.Add(okButton)
            Controls.Add(cancelButton)
            AcceptButton = okButton
            Me.CancelButton = cancelButton
            ' Each distinct tag adds 30 to top. Two tags give a top of 72, a client height of 112
            ' and buttons at y 78.
            ClientSize = New Size(334, top + 40)
        End Sub

        Private Sub OkClicked(ByVal sender As Object, ByVal e As EventArgs)
            Dim result As String = phrase
            For Each tag As KeyValuePair(Of String, TextBox) In tagBoxes
                ' Replace changes every occurrence, so a tag used twice in the phrase gets the
                ' same text in both places.
                result = result.Replace(tag.Key, tag.Value.Text)
            Next
            gTempString1 = result
            DialogResult = DialogResult.OK
        End Sub

    End Class

End Namespace
