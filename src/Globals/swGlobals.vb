Imports System.Drawing.Drawing2D
Imports Microsoft.Win32

Namespace Global.Melralin.Solutions.Globals

    ''' <summary>
    ''' The host program's settings and shared state, which the controls read and write.
    ''' </summary>
    Public Module swGlobals

        Public gRunAsKiosk, gEnableSpellchecking, gEnableCanadianSettings, gEnableAustralianSettings, gDisplayPhrasesOnDoubleClick As Boolean
        Public gCheckedColor1, gCheckedColor2, gCheckedColor3 As Color
        Public gColorScheme, gNotesMiscKey, gWorxPhraseScreenPartId As Integer
        Public gGradientLinearMode1 As LinearGradientMode
        Public gLastControl, gWorxPhraseSender As Control
        Public gWorxPhrase, gMdiWindowHandle As Form
        Public gTempString1 As String
        ''' <summary>
        ''' The database connection; a host sets a SqlConnection here.
        ''' </summary>
        Public gDBConnection1 As IDbConnection

        ''' <summary>
        ''' One lookup list: the entries at the same index of the three arrays form one entry.
        ''' </summary>
        Public Structure ComboBoxList
            Public Description() As String
            Public nCodeValue() As Integer
            Public sCodeValue() As String
        End Structure
        Public ComboBoxValues() As ComboBoxList
        Public ComboBoxStaticValues() As ComboBoxList

        Public Sub DrawGradientFromPaint(ByVal e As PaintEventArgs, ByVal control As Control, ByVal mode As LinearGradientMode)
            DrawGradient(e.Graphics, control.ClientRectangle, mode)
        End Sub

        Public Sub DrawGradientFromPaint(ByVal e As PaintEventArgs, ByVal mode As LinearGradientMode)
            DrawGradient(e.Graphics, e.ClipRectangle, mode)
        End Sub

        Private Sub DrawGradient(ByVal g As Graphics, ByVal area As Rectangle, ByVal mode As LinearGradientMode)
            If area.Width <= 0 Or area.Height <= 0 Then Exit Sub
            Using brush As New LinearGradientBrush(area, Color.White, Color.LightSteelBlue, mode)
                g.FillRectangle(brush, area)
            End Using
        End Sub

        ''' <summary>
        ''' The caption stored for the control in that language, or "" when none is stored.
        ''' </summary>
        Public Function GetControlLanguageTranslation(ByVal languageId As Integer, ByVal controlId As Integer) As String
            Dim caption As Object = NewCommand("SELECT caption_text FROM control_translations WHERE language_id = @p0 AND control_id = @p1", languageId, controlId).ExecuteScalar()
            If caption Is Nothing OrElse caption Is DBNull.Value Then Return ""
            Return CStr(caption)
        End Function

        ''' <summary>
        ''' The next free key of the column: its largest value plus one, or 1 for an empty table.
        ''' </summary>
        Public Function GetKey(ByVal tableName As String, ByVal columnName As String) As Decimal
            Dim largest As Object = NewCommand("SELECT MAX(" & columnName & ") FROM " & tableName).ExecuteScalar()
            If largest Is Nothing OrElse largest Is DBNull.Value Then Return 1
            Return CDec(largest) + 1
        End Function

        ''' <summary>
        ''' Adds the values learned for dynamicId, or for populateFrom when that is not 0, to the
        ''' combo's list: as rows of its DataTable when it is bound to one, as items otherwise.
        ''' </summary>
        Public Sub LoadLearningCombo(ByVal dynamicId As Integer, ByVal combo As ComboBox, ByVal populateFrom As Integer)
            If populateFrom <> 0 Then dynamicId = populateFrom
            Dim table As DataTable = TryCast(combo.DataSource, DataTable)
            Using reader As IDataReader = NewCommand("SELECT learned_value FROM learned_values WHERE dynamic_id = @p0", dynamicId).ExecuteReader()
                While reader.Read()
                    If table Is Nothing Then
                        combo.Items.Add(reader.GetString(0))
                    Else
                        Dim row As DataRow = table.NewRow()
                        row(0) = reader.GetString(0)
                        If table.Columns.Count > 1 AndAlso table.Columns(1).DataType Is GetType(String) Then row(1) = row(0)
                        table.Rows.Add(row)
                    End If
                End While
            End Using
        End Sub

        ''' <summary>
        ''' A path on a drive letter mapped to a network share, as \\server\share\rest; any other
        ''' path as it was.
        ''' </summary>
        Public Function GetUNCPath(ByVal path As String) As String
            If path Is Nothing OrElse path.Length < 2 OrElse path(1) <> ":"c OrElse Not Char.IsLetter(path(0)) Then Return path
            Using drive As RegistryKey = Registry.CurrentUser.OpenSubKey("Network\" & path(0))
                If drive Is Nothing Then Return path
                Dim share As String = CStr(drive.GetValue("RemotePath", ""))
                If share = "" Then Return path
                Return share.TrimEnd("\"c) & path.Substring(2)
            End Using
        End Function

        Private Function NewCommand(ByVal commandText As String, ByVal ParamArray values() As Object) As IDbCommand
            If gDBConnection1.State = ConnectionState.Closed Then gDBConnection1.Open()
            Dim command As IDbCommand = gDBConnection1.CreateCommand()
            command.CommandText = commandText
            For i As Integer = 0 To values.Length - 1
                Dim parameter As IDbDataParameter = command.CreateParameter()
                parameter.ParameterName = "@p" & i
                parameter.Value = values(i)
                command.Parameters.Add(parameter)
            Next
            Return command
        End Function

    End Module

End Namespace
