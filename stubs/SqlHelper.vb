' PostgreSQL stands in for SQL Server here. This replaces Microsoft.ApplicationBlocks.Data.SqlHelper,
' which no registry serves, with the three calls that the module makes: each calls the PostgreSQL
' function of that name with the values in order, through Npgsql.
Imports System.Data
Imports Npgsql

Namespace Microsoft.ApplicationBlocks.Data
    Public Class SqlHelper
        Private Shared Function OpenCommand(connectionString As String, spName As String, parameterValues() As Object) As NpgsqlCommand
            Dim cmd As New NpgsqlCommand(spName, New NpgsqlConnection(connectionString)) With {.CommandType = CommandType.StoredProcedure}
            For Each value As Object In parameterValues
                cmd.Parameters.Add(New NpgsqlParameter With {.Value = If(value, DBNull.Value)})
            Next
            cmd.Connection.Open()
            Return cmd
        End Function

        Public Shared Function ExecuteScalar(connectionString As String, spName As String, ParamArray parameterValues() As Object) As Object
            Using cmd As NpgsqlCommand = OpenCommand(connectionString, spName, parameterValues), connection As NpgsqlConnection = cmd.Connection
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Shared Function ExecuteNonQuery(connectionString As String, spName As String, ParamArray parameterValues() As Object) As Integer
            Using cmd As NpgsqlCommand = OpenCommand(connectionString, spName, parameterValues), connection As NpgsqlConnection = cmd.Connection
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ' Closing the reader closes its connection.
        Public Shared Function ExecuteReader(connectionString As String, spName As String, ParamArray parameterValues() As Object) As IDataReader
            Return OpenCommand(connectionString, spName, parameterValues).ExecuteReader(CommandBehavior.CloseConnection)
        End Function
    End Class
End Namespace
