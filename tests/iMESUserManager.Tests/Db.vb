Imports velvaNex.DataBase

''' <summary>Rows the tests make and read back, through 017 with the settings of App.config (012's and 013's tests).</summary>
Friend Module Db
    Friend ReadOnly DbType As String = New velvaNex.Settings.AppSettings().GetDataBaseType()
    Friend ReadOnly Conn As String = New velvaNex.Settings.AppSettings().GetConnectionString(DbType)

    ''' <summary>A key of its own for each test: "T5" and six hex digits.</summary>
    Friend Function NewId() As String
        Return "T5" & Guid.NewGuid().ToString("N").Substring(0, 6).ToUpper()
    End Function

    ''' <summary>Runs one statement whose :p0, :p1 ... markers take the values in order.</summary>
    Friend Sub Sql(ByVal statement As String, ByVal ParamArray values() As Object)
        iMESSql.ExecuteSQLNoneQuery_Parameter(DbType, Conn, statement, Params(values))
    End Sub

    Friend Function Table(ByVal statement As String, ByVal ParamArray values() As Object) As DataTable
        Dim dt As New DataTable
        Dim cnn As IDbConnection = iMESSql.CreateConnection(Conn)
        Try
            iMESSql.ExecuteSQLQuery_Adapter(statement, dt, Params(values), cnn)
        Finally
            iMESSql.CloseConnection(cnn)
        End Try
        Return dt
    End Function

    Private Function Params(ByVal values() As Object) As List(Of clsDbParameter)
        Dim lst As New List(Of clsDbParameter)
        For i As Integer = 0 To values.Length - 1
            lst.Add(New clsDbParameter("p" & i, values(i)))
        Next
        Return lst
    End Function
End Module
