Namespace Global.Melralin.Solutions.swDBHelper

    ''' <summary>
    ''' Runs commands on a database connection.
    ''' </summary>
    Public Class dbHelper

        ''' <summary>
        ''' Opens the connection if it is closed, runs the command and returns the rows affected.
        ''' </summary>
        Public Shared Function ExecuteNonQuery(ByVal connection As IDbConnection, ByVal commandType As CommandType, ByVal commandText As String) As Integer
            If connection.State = ConnectionState.Closed Then connection.Open()
            Using command As IDbCommand = connection.CreateCommand()
                command.CommandType = commandType
                command.CommandText = commandText
                Return command.ExecuteNonQuery()
            End Using
        End Function

    End Class

End Namespace
