Imports System.Reflection
Imports SqlServerStandIn

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test starts with fresh host settings and a database holding src/Schema.sql, and closes
''' the forms it shows.
''' </summary>
Public MustInherit Class ControlTest
    Implements IDisposable

    Protected ReadOnly Forms As New List(Of Form)
    Private ReadOnly Folders As New List(Of String)

    Protected Sub New()
        gRunAsKiosk = False : gEnableSpellchecking = False : gDisplayPhrasesOnDoubleClick = False
        gNotesMiscKey = 0 : gLastControl = Nothing : gWorxPhraseSender = Nothing : gTempString1 = Nothing
        gCheckedColor1 = Color.Khaki : gCheckedColor2 = Color.LightGreen : gCheckedColor3 = Color.Pink
        gGradientLinearMode1 = Drawing2D.LinearGradientMode.Vertical
        gDBConnection1 = New InMemorySqlConnection()
        Sql(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Schema.sql")))
    End Sub

    Protected Shared Function Sql(ByVal text As String) As Object
        If gDBConnection1.State <> ConnectionState.Open Then gDBConnection1.Open()
        Dim command As IDbCommand = gDBConnection1.CreateCommand()
        command.CommandText = text
        Return command.ExecuteScalar()
    End Function

    Protected Shared Function Column(ByVal table As String, ByVal name As String) As List(Of String)
        Dim values As New List(Of String)
        Dim command As IDbCommand = gDBConnection1.CreateCommand()
        command.CommandText = "SELECT " & name & " FROM " & table
        Using reader As IDataReader = command.ExecuteReader()
            While reader.Read()
                values.Add(reader(0).ToString())
            End While
        End Using
        Return values
    End Function

    ''' <summary>
    ''' Shows a form holding the controls, as a host does.
    ''' </summary>
    Protected Function Show(ByVal ParamArray controls() As Control) As Form
        Dim form As New Form With {.Width = 400, .Height = 300}
        For Each control As Control In controls
            form.Controls.Add(control)
        Next
        Forms.Add(form)
        form.Show()
        form.Refresh()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>
    ''' Calls a protected On... method, as the mouse or the keyboard would.
    ''' </summary>
    Protected Shared Sub Raise(ByVal target As Control, ByVal method As String, ByVal e As EventArgs)
        target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public, Nothing, {e.GetType()}, Nothing).Invoke(target, {e})
    End Sub

    ''' <summary>
    ''' Runs the action on the first open form of the type once the dialog about to open shows.
    ''' </summary>
    Protected Sub WhenDialogOpens(Of T As Form)(ByVal action As Action(Of T))
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) Not Forms.Contains(f))
                                   If dialog Is Nothing Then Exit Sub
                                   timer.Stop()
                                   action(dialog)
                               End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Makes an empty file of that name in a new temporary folder and returns its path. When Mono's
    ''' open file dialog shows, the path goes into its empty "File name" box, then Open is clicked.
    ''' ChosenFilter keeps the filter that the dialog showed.
    ''' </summary>
    Protected ChosenFilter As String

    Protected Function ChooseInFileDialog(ByVal fileName As String) As String
        Dim folder As String = Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())).FullName
        Folders.Add(folder)
        Dim path As String = IO.Path.Combine(folder, fileName)
        File.WriteAllText(path, "")
        WhenDialogOpens(Of Form)(Sub(dialog)
                                     ChosenFilter = Descendants(dialog).OfType(Of ComboBox)().First(Function(c) c.Text.Contains("(*.")).Text
                                     Descendants(dialog).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.Text = "").Text = path
                                     Descendants(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Open").PerformClick()
                                 End Sub)
        Return path
    End Function

    Protected Shared Function Descendants(ByVal parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form As Form In Forms
            form.Close()
            form.Dispose()
        Next
        Folders.ForEach(Sub(folder) Directory.Delete(folder, True))
    End Sub
End Class
