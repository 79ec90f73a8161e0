' Stand-in for SqlHelper (no registry serves it), over MariaDB in place of SQL Server: each call
' runs CALL spName(?, ...) through MySqlConnector, the values as positional parameters.
Imports System.Data
Imports System.Linq
Imports MySqlConnector

Public NotInheritable Class SqlHelper

    Private Shared Function CreateCommand(ByVal connection As MySqlConnection, ByVal spName As String, ByVal parameterValues As Object()) As MySqlCommand
        Dim command As New MySqlCommand("CALL " & spName & "(" & String.Join(", ", parameterValues.Select(Function(v) "?")) & ")", connection)
        For Each value As Object In parameterValues
            ' Each parameter carries only its value, with no name or type, where SqlHelper first
            ' reads the procedure's declared parameters from SQL Server and fills them in order.
            command.Parameters.Add(New MySqlParameter With {.Value = If(value, DBNull.Value)})
        Next
        Return command
    End Function

    Public Shared Function ExecuteScalar(ByVal connectionString As String, ByVal spName As String, ByVal ParamArray parameterValues As Object()) As Object
        Using connection As New MySqlConnection(connectionString)
            connection.Open()
            Return CreateCommand(connection, spName, parameterValues).ExecuteScalar()
        End Using
    End Function

    Public Shared Function ExecuteNonQuery(ByVal connectionString As String, ByVal spName As String, ByVal ParamArray parameterValues As Object()) As Integer
        Using connection As New MySqlConnection(connectionString)
            connection.Open()
            Return CreateCommand(connection, spName, parameterValues).ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>The reader closes its connection when it is closed.</summary>
    Public Shared Function ExecuteReader(ByVal connectionString As String, ByVal spName As String, ByVal ParamArray parameterValues As Object()) As IDataReader
        Dim connection As New MySqlConnection(connectionString)
        connection.Open()
        Return CreateCommand(connection, spName, parameterValues).ExecuteReader(CommandBehavior.CloseConnection)
    End Function

End Class
