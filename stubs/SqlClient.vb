' Stand-in for SQL Server's client, which cannot be had on this machine. The account windows'
' SQL and parameters are handed on to MariaDB through MySql.Data: the database is the one the
' connection string's Initial Catalog names, on this machine, and SQL Server's case-sensitive
' collation becomes MariaDB's utf8mb4_bin. Only the members the program calls are here.
Imports MySql.Data.MySqlClient

Namespace Global.System.Data.SqlClient

    Public Class SqlConnection
        Implements IDisposable

        Friend ReadOnly Connection As MySqlConnection

        Public Sub New(connectionString As String)
            Dim settings As New Common.DbConnectionStringBuilder() With {.ConnectionString = connectionString}
            Connection = New MySqlConnection($"server=localhost;user id=root;password=;database={settings("Initial Catalog")};charset=utf8mb4")
        End Sub

        Public Sub Open()
            Connection.Open()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Connection.Dispose()
        End Sub
    End Class

    Public Class SqlCommand
        Implements IDisposable

        Private ReadOnly command As MySqlCommand

        Public Sub New(commandText As String, connection As SqlConnection)
            command = New MySqlCommand(commandText.Replace("COLLATE Latin1_General_CS_AS", "COLLATE utf8mb4_bin"), connection.Connection)
        End Sub

        Public ReadOnly Property Parameters As MySqlParameterCollection
            Get
                Return command.Parameters
            End Get
        End Property

        Public Function ExecuteScalar() As Object
            Return command.ExecuteScalar()
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return command.ExecuteNonQuery()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            command.Dispose()
        End Sub
    End Class

End Namespace
