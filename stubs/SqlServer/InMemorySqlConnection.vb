' Stand-in for SQL Server, which can't run here: an in-memory ADO.NET connection that keeps its
' tables as DataTables and executes the statements this project sends: CREATE TABLE, INSERT INTO
' ... VALUES, SELECT a column or MAX(column) with a WHERE of column = value terms joined by AND,
' and IF NOT EXISTS (SELECT ...) BEGIN ... END. Other text fails as a server would.
Imports System.Text.RegularExpressions

Public Class InMemorySqlConnection
    Implements IDbConnection

    Friend ReadOnly Tables As New DataSet
    Private connectionState As ConnectionState = ConnectionState.Closed

    Public Property ConnectionString As String = "" Implements IDbConnection.ConnectionString
    Public ReadOnly Property ConnectionTimeout As Integer = 15 Implements IDbConnection.ConnectionTimeout
    ''' <summary>
    ''' Database always reads "" here, where SqlConnection reports the database named in its
    ''' connection string, which this class stores but never reads.
    ''' </summary>
    Public ReadOnly Property Database As String = "" Implements IDbConnection.Database

    Public ReadOnly Property State As ConnectionState Implements IDbConnection.State
        Get
            Return connectionState
        End Get
    End Property

    ''' <summary>
    ''' Opening an already open connection just leaves it open, where SqlConnection throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Sub Open() Implements IDbConnection.Open
        connectionState = ConnectionState.Open
    End Sub

    Public Sub Close() Implements IDbConnection.Close
        connectionState = ConnectionState.Closed
    End Sub

    ''' <summary>
    ''' This and both BeginTransaction overloads throw NotSupportedException, where SqlConnection
    ''' switches database or starts a transaction.
    ''' </summary>
    Public Sub ChangeDatabase(ByVal databaseName As String) Implements IDbConnection.ChangeDatabase
        Throw New NotSupportedException()
    End Sub

    Public Function BeginTransaction() As IDbTransaction Implements IDbConnection.BeginTransaction
        Throw New NotSupportedException()
    End Function

    Public Function BeginTransaction(ByVal il As IsolationLevel) As IDbTransaction Implements IDbConnection.BeginTransaction
        Throw New NotSupportedException()
    End Function

    Public Function CreateCommand() As IDbCommand Implements IDbConnection.CreateCommand
        Return New InMemorySqlCommand With {.Connection = Me}
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Close()
    End Sub
End Class

Public Class InMemorySqlCommand
    Implements IDbCommand

    ' Hands out the parameters and their collection; it never connects anywhere.
    Private ReadOnly parameterSource As New SqlClient.SqlCommand

    Public Property CommandText As String = "" Implements IDbCommand.CommandText
    Public Property CommandTimeout As Integer = 30 Implements IDbCommand.CommandTimeout
    Public Property CommandType As CommandType = CommandType.Text Implements IDbCommand.CommandType
    Public Property Connection As IDbConnection Implements IDbCommand.Connection
    Public Property Transaction As IDbTransaction Implements IDbCommand.Transaction
    Public Property UpdatedRowSource As UpdateRowSource Implements IDbCommand.UpdatedRowSource

    Public ReadOnly Property Parameters As IDataParameterCollection Implements IDbCommand.Parameters
        Get
            Return parameterSource.Parameters
        End Get
    End Property

    Public Function CreateParameter() As IDbDataParameter Implements IDbCommand.CreateParameter
        Return parameterSource.CreateParameter()
    End Function

    Public Function ExecuteNonQuery() As Integer Implements IDbCommand.ExecuteNonQuery
        Return Run().RowsAffected
    End Function

    Public Function ExecuteScalar() As Object Implements IDbCommand.ExecuteScalar
        Dim result As DataTable = Run().Result
        If result Is Nothing OrElse result.Rows.Count = 0 Then Return Nothing
        Return result.Rows(0)(0)
    End Function

    Public Function ExecuteReader() As IDataReader Implements IDbCommand.ExecuteReader
        Return New DataTableReader(If(Run().Result, New DataTable))
    End Function

    ''' <summary>
    ''' The behavior is ignored, so for example CloseConnection does not close the connection when
    ''' the reader closes, unlike SqlCommand.
    ''' </summary>
    Public Function ExecuteReader(ByVal behavior As CommandBehavior) As IDataReader Implements IDbCommand.ExecuteReader
        Return ExecuteReader()
    End Function

    Public Sub Cancel() Implements IDbCommand.Cancel
    End Sub

    Public Sub Prepare() Implements IDbCommand.Prepare
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        parameterSource.Dispose()
    End Sub

    Private Function Run() As Batch
        Dim server As InMemorySqlConnection = TryCast(Connection, InMemorySqlConnection)
        If server Is Nothing OrElse server.State <> ConnectionState.Open Then Throw New InvalidOperationException("The command requires an open connection.")
        ' SqlCommand also runs CommandType.StoredProcedure, which this class refuses.
        If CommandType <> CommandType.Text Then Throw New NotSupportedException("Only text commands are supported.")
        Dim work As New Batch(CommandText, server.Tables, parameterSource.Parameters)
        work.Execute()
        Return work
    End Function

    ''' <summary>
    ''' Parses and runs one command text, statement by statement.
    ''' </summary>
    Private Class Batch
        Private Shared ReadOnly TokenPattern As New Regex("\s+|--[^\n]*|(?<t>N?'(?:[^']|'')*'|\[[^\]]*\]|@\w+|\d+(?:\.\d+)?|\w+|\S)")
        Private ReadOnly tokens As New List(Of String)
        Private ReadOnly tables As DataSet
        Private ReadOnly parameters As IDataParameterCollection
        Private position As Integer
        Public RowsAffected As Integer = -1
        Public Result As DataTable

        Public Sub New(ByVal text As String, ByVal tables As DataSet, ByVal parameters As IDataParameterCollection)
            For Each token As Match In TokenPattern.Matches(text)
                If token.Groups("t").Success Then tokens.Add(token.Value)
            Next
            Me.tables = tables
            Me.parameters = parameters
        End Sub

        Public Sub Execute()
            While position < tokens.Count
                If Not Accept(";") Then Statement(True, True)
            End While
        End Sub

        Private Sub Statement(ByVal run As Boolean, ByVal topLevel As Boolean)
            Select Case Peek().ToUpperInvariant()
                Case "CREATE"
                    CreateTable(run)
                Case "INSERT"
                    Insert(run)
                Case "SELECT"
                    Dim rows As DataTable = SelectRows(run)
                    If topLevel Then Result = rows
                Case "IF"
                    IfNotExists(run)
                Case Else
                    Throw SyntaxError()
            End Select
        End Sub

        Private Sub CreateTable(ByVal run As Boolean)
            Expect("CREATE") : Expect("TABLE")
            Dim table As New DataTable(Name())
            Expect("(")
            Do
                Dim column As String = Name()
                Dim type As Type
                Select Case Name().ToUpperInvariant()
                    Case "INT", "INTEGER", "SMALLINT", "TINYINT"
                        type = GetType(Integer)
                    Case "BIGINT"
                        type = GetType(Long)
                    Case "DECIMAL", "NUMERIC", "MONEY"
                        type = GetType(Decimal)
                    Case "DATETIME", "DATE", "SMALLDATETIME"
                        type = GetType(Date)
                    Case "BIT"
                        type = GetType(Boolean)
                    Case Else
                        ' Any other type name, such as FLOAT or UNIQUEIDENTIFIER, becomes a String
                        ' column here, where SQL Server would store numbers or GUIDs.
                        type = GetType(String)
                End Select
                table.Columns.Add(column, type)
                ' Sizes and constraints (NOT NULL, PRIMARY KEY, ...) are read past.
                Dim depth As Integer = 0
                ' Because constraints are skipped, NULLs in NOT NULL columns and duplicate primary
                ' keys are accepted here, where SQL Server rejects them. Defaults are skipped too,
                ' so columns an INSERT leaves out stay null.
                While depth > 0 OrElse (Peek() <> "," AndAlso Peek() <> ")")
                    If Peek() = "(" Then depth += 1
                    If Peek() = ")" Then depth -= 1
                    Take()
                End While
            Loop While Accept(",")
            Expect(")")
            If Not run Then Exit Sub
            If tables.Tables.Contains(table.TableName) Then Throw New DataException("There is already an object named '" & table.TableName & "' in the database.")
            tables.Tables.Add(table)
        End Sub

        Private Sub Insert(ByVal run As Boolean)
            Expect("INSERT") : Accept("INTO")
            Dim tableName As String = Name()
            Dim columns As New List(Of String)
            Dim values As New List(Of Object)
            Expect("(")
            Do
                columns.Add(Name())
            Loop While Accept(",")
            Expect(")") : Expect("VALUES") : Expect("(")
            Do
                values.Add(Value())
            Loop While Accept(",")
            Expect(")")
            If columns.Count <> values.Count Then Throw New DataException("The INSERT statement has " & columns.Count & " columns and " & values.Count & " values.")
            If Not run Then Exit Sub
            Dim table As DataTable = FindTable(tableName)
            Dim row As DataRow = table.NewRow()
            For i As Integer = 0 To columns.Count - 1
                row(FindColumn(table, columns(i))) = values(i)
            Next
            table.Rows.Add(row)
            RowsAffected = Math.Max(RowsAffected, 0) + 1
        End Sub

        Private Function SelectRows(ByVal run As Boolean) As DataTable
            Expect("SELECT")
            Dim maximum As Boolean = Accept("MAX")
            If maximum Then Expect("(")
            Dim columnName As String = Name()
            If maximum Then Expect(")")
            Expect("FROM")
            Dim tableName As String = Name()
            Dim terms As New List(Of KeyValuePair(Of String, Object))
            If Accept("WHERE") Then
                Do
                    Dim termColumn As String = Name()
                    Expect("=")
                    terms.Add(New KeyValuePair(Of String, Object)(termColumn, Value()))
                Loop While Accept("AND")
            End If
            If Not run Then Return Nothing

            Dim table As DataTable = FindTable(tableName)
            Dim column As DataColumn = FindColumn(table, columnName)
            Dim result As New DataTable
            result.Columns.Add(If(maximum, "", column.ColumnName), column.DataType)
            Dim largest As Object = DBNull.Value
            For Each row As DataRow In table.Rows
                Dim matches As Boolean = True
                For Each term As KeyValuePair(Of String, Object) In terms
                    matches = matches AndAlso SameValue(row(FindColumn(table, term.Key)), term.Value)
                Next
                If Not matches Then Continue For
                If Not maximum Then
                    result.Rows.Add(row(column))
                ElseIf row(column) IsNot DBNull.Value AndAlso (largest Is DBNull.Value OrElse CType(row(column), IComparable).CompareTo(largest) > 0) Then
                    largest = row(column)
                End If
            Next
            If maximum Then result.Rows.Add(largest)
            Return result
        End Function

        Private Sub IfNotExists(ByVal run As Boolean)
            Expect("IF") : Expect("NOT") : Expect("EXISTS") : Expect("(")
            Dim found As DataTable = SelectRows(run)
            Expect(")")
            Dim runBody As Boolean = run AndAlso found.Rows.Count = 0
            If Accept("BEGIN") Then
                While Not Accept("END")
                    If Not Accept(";") Then Statement(runBody, False)
                End While
            Else
                Statement(runBody, False)
            End If
        End Sub

        ''' <summary>
        ''' A literal, NULL or a parameter.
        ''' </summary>
        Private Function Value() As Object
            Dim token As String = Take()
            If token.EndsWith("'") AndAlso token.Length > 1 AndAlso (token.StartsWith("'") OrElse token.StartsWith("N'")) Then
                Return token.Substring(token.IndexOf("'"c) + 1, token.Length - token.IndexOf("'"c) - 2).Replace("''", "'")
            ElseIf token = "-" AndAlso Peek() <> "" AndAlso Char.IsDigit(Peek()(0)) Then
                Return -Decimal.Parse(Take(), CultureInfo.InvariantCulture)
            ElseIf Char.IsDigit(token(0)) Then
                Return Decimal.Parse(token, CultureInfo.InvariantCulture)
            ElseIf token.ToUpperInvariant() = "NULL" Then
                Return DBNull.Value
            ElseIf token.StartsWith("@") Then
                If Not parameters.Contains(token) Then Throw New DataException("Must declare the scalar variable """ & token & """.")
                Return If(CType(parameters(token), IDataParameter).Value, DBNull.Value)
            End If
            position -= 1
            Throw SyntaxError()
        End Function

        ''' <summary>
        ''' Text compares without regard to case, as under the server's default collation; NULL
        ''' equals nothing.
        ''' </summary>
        Private Shared Function SameValue(ByVal stored As Object, ByVal wanted As Object) As Boolean
            If stored Is DBNull.Value OrElse wanted Is DBNull.Value Then Return False
            If TypeOf stored Is String Then Return String.Equals(CStr(stored), Convert.ToString(wanted, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase)
            Return stored.Equals(Convert.ChangeType(wanted, stored.GetType(), CultureInfo.InvariantCulture))
        End Function

        Private Function FindTable(ByVal tableName As String) As DataTable
            If Not tables.Tables.Contains(tableName) Then Throw New DataException("Invalid object name '" & tableName & "'.")
            Return tables.Tables(tableName)
        End Function

        Private Shared Function FindColumn(ByVal table As DataTable, ByVal columnName As String) As DataColumn
            If Not table.Columns.Contains(columnName) Then Throw New DataException("Invalid column name '" & columnName & "'.")
            Return table.Columns(columnName)
        End Function

        Private Function Name() As String
            Dim token As String = Take()
            If token.StartsWith("[") Then Return token.Substring(1, token.Length - 2)
            If Not Regex.IsMatch(token, "^[A-Za-z_]\w*$") Then
                position -= 1
                Throw SyntaxError()
            End If
            Return token
        End Function

        Private Function Peek() As String
            If position < tokens.Count Then Return tokens(position)
            Return ""
        End Function

        Private Function Take() As String
            If position >= tokens.Count Then Throw New DataException("Incorrect syntax near the end of the command.")
            position += 1
            Return tokens(position - 1)
        End Function

        Private Function Accept(ByVal word As String) As Boolean
            If Not String.Equals(Peek(), word, StringComparison.OrdinalIgnoreCase) Then Return False
            position += 1
            Return True
        End Function

        Private Sub Expect(ByVal word As String)
            If Not Accept(word) Then Throw SyntaxError()
        End Sub

        ''' <summary>
        ''' Parse and lookup failures surface as DataException here, where SqlClient raises
        ''' SqlException for server errors.
        ''' </summary>
        Private Function SyntaxError() As Exception
            If position >= tokens.Count Then Return New DataException("Incorrect syntax near the end of the command.")
            Return New DataException("Incorrect syntax near '" & tokens(position) & "'.")
        End Function
    End Class
End Class
