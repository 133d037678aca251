Imports System.Configuration
Imports MySqlConnector

Namespace Passwordstate
    ''' <summary>The MariaDB database named by the site's connection string.</summary>
    Friend Module Database
        ''' <summary>
        ''' Opens a new connection on every call; the caller owns it and must dispose it, as Query,
        ''' Scalar and Execute do through Using.
        ''' </summary>
        Friend Function Open() As MySqlConnection
            Dim connection As New MySqlConnection(ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString)
            connection.Open()
            Return connection
        End Function

        Private Function Command(connection As MySqlConnection, sql As String, parameters As Object()) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, connection)
            ' Pairs are read as name then value: "@a", 1, "@b", 2 adds @a = 1 and @b = 2; an odd
            ' trailing name is skipped, and an empty array adds nothing.
            For i As Integer = 0 To parameters.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(parameters(i)), parameters(i + 1))
            Next
            Return cmd
        End Function

        ''' <summary>The rows of a query; parameters come as name, value pairs.</summary>
        Friend Function Query(sql As String, ParamArray parameters As Object()) As DataTable
            Dim table As New DataTable()
            ' Using closes the connection and disposes the adapter after Fill, also when Fill
            ' throws.
            Using connection As MySqlConnection = Open(), adapter As New MySqlDataAdapter(Command(connection, sql, parameters))
                adapter.Fill(table)
            End Using
            Return table
        End Function

        ''' <summary>
        ''' Returns the first column of the first row, or Nothing when no row comes back, which
        ''' LoadGridSettings checks for.
        ''' </summary>
        Friend Function Scalar(sql As String, ParamArray parameters As Object()) As Object
            Using connection As MySqlConnection = Open(), cmd As MySqlCommand = Command(connection, sql, parameters)
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Friend Sub Execute(sql As String, ParamArray parameters As Object())
            Using connection As MySqlConnection = Open(), cmd As MySqlCommand = Command(connection, sql, parameters)
                cmd.ExecuteNonQuery()
            End Using
        End Sub
    End Module
End Namespace
