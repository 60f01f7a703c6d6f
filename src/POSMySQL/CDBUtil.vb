Imports System.Configuration
Imports System.Data
Imports MySql.Data.MySqlClient

Namespace POSMySQL.POSControl
    ' Opens the inventory databases with the login of Web.config's appSettings and runs the queries of the
    ' other classes, each value a parameter.
    Public Class CDBUtil

        ''' <summary>
        ''' Uses the DBServer and DBName appSettings. The overload serves other servers and
        ''' databases, such as those in ipconnection rows.
        ''' </summary>
        Public Function EstablishConnection() As MySqlConnection
            Return EstablishConnection(ConfigurationManager.AppSettings("DBServer"), ConfigurationManager.AppSettings("DBName"))
        End Function

        ''' <summary>
        ''' Returns an already opened connection that the caller owns and must close. utf8mb4 is set
        ''' so that Thai text is stored and read without loss.
        ''' </summary>
        Public Function EstablishConnection(ByVal server As String, ByVal dbName As String) As MySqlConnection
            Dim builder As New MySqlConnectionStringBuilder()
            builder.Server = server
            builder.Database = dbName
            builder.UserID = ConfigurationManager.AppSettings("DBUser")
            builder.Password = ConfigurationManager.AppSettings("DBPassword")
            builder.CharacterSet = "utf8mb4"
            builder.SslMode = MySqlSslMode.Disabled
            Dim cnn As New MySqlConnection(builder.ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        ' nameValues: parameter name, value, name, value...
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray nameValues() As Object) As DataTable
            ' The adapter is disposed after Fill, while the connection stays as the caller passed
            ' it.
            Dim table As New DataTable()
            Using adapter As New MySqlDataAdapter(NewCommand(sql, cnn, nameValues))
                adapter.Fill(table)
            End Using
            Return table
        End Function

        Public Function Execute(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray nameValues() As Object) As Integer
            ' Returns the number of affected rows; RequestPrepareBatch_AddDocumentDataInToBatch
            ' reads 0 as a skipped insert.
            Return NewCommand(sql, cnn, nameValues).ExecuteNonQuery()
        End Function

        Private Function NewCommand(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal nameValues() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, cnn)
            ' Steps by two up to Length-2, so four items give the pairs (0,1) and (2,3). A
            ' trailing name without a value is ignored, and an empty array adds no parameters.
            For i As Integer = 0 To nameValues.Length - 2 Step 2
                ' AddWithValue takes the parameter type from the .NET value, so Booleans such as
                ' @delivery and Dates such as @start are sent typed.
                cmd.Parameters.AddWithValue(CStr(nameValues(i)), nameValues(i + 1))
            Next
            Return cmd
        End Function
    End Class
End Namespace
