Imports MySql.Data.MySqlClient

' Reads and writes the test's own rows; values go in as @p0, @p1, ...
Public Module Db
    Private Function Parameters(values As Object()) As MySqlParameter()
        ' Each value is bound by its position, so ("5000", "Secret1") become @p0 and @p1, matching
        ' the placeholders the tests write.
        Return values.Select(Function(v, i) New MySqlParameter("@p" & i, v)).ToArray()
    End Function

    Public Function Scalar(database As String, sql As String, ParamArray values As Object()) As Object
        ' Every call opens its own connection to the local server, in the database the caller
        ' names.
        Return MySqlHelper.ExecuteScalar($"server=localhost;user id=root;password=;database={database}", sql, Parameters(values))
    End Function

    Public Sub Execute(database As String, sql As String, ParamArray values As Object())
        MySqlHelper.ExecuteNonQuery($"server=localhost;user id=root;password=;database={database}", sql, Parameters(values))
    End Sub
End Module
