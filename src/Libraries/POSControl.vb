Namespace POSMySQL.POSControl

    ' Purpose  : ติดต่อฐานข้อมูล MySQL ตาม connection string "POS" ใน Web.config
    Public Class CDBUtil

        Public Function EstablishConnection() As MySqlConnection
            ' The connection is opened immediately, and the caller owns it: neither List nor
            ' sqlExecute closes it.
            Dim cnn As New MySqlConnection(ConfigurationManager.ConnectionStrings("POS").ConnectionString)
            cnn.Open()
            Return cnn
        End Function

        ' Purpose  : คืนผลของคำสั่ง select; ค่าใน values ส่งเป็นพารามิเตอร์ @p0, @p1, ...
        Public Function List(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As DataTable
            Dim dt As New DataTable
            ' Fill runs on the caller's open connection and the adapter is disposed afterwards. An
            ' empty result gives a table with columns but no rows.
            Using da As New MySqlDataAdapter(NewCommand(sql, cnn, values))
                da.Fill(dt)
            End Using
            Return dt
        End Function

        Public Function sqlExecute(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal ParamArray values() As Object) As Integer
            Using cmd As MySqlCommand = NewCommand(sql, cnn, values)
                ' Returns the affected row count; callers test for 0 to detect that a status
                ' condition in the WHERE matched nothing.
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Private Function NewCommand(ByVal sql As String, ByVal cnn As MySqlConnection, ByVal values() As Object) As MySqlCommand
            Dim cmd As New MySqlCommand(sql, cnn)
            ' Parameters are named by position, so values(0) binds @p0. A placeholder may appear
            ' more than once in the SQL and binds the same value each time. No values means no
            ' parameters.
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd
        End Function
    End Class

    Public Class FormatClass
        Public MaterialQtyFormat As String = ""
    End Class

    Public Class UtilityFunction
        ' Purpose  : อ่านรูปแบบการแสดงตัวเลขจากตาราง property
        Public Sub FormatParam(ByVal format As FormatClass, ByVal langID As Integer, ByVal cnn As MySqlConnection)
            Dim dt As DataTable = New CDBUtil().List("SELECT MaterialQtyFormat FROM property", cnn)
            ' Only the first property row is used; with no rows, the format keeps its current
            ' value.
            If dt.Rows.Count > 0 Then format.MaterialQtyFormat = dt.Rows(0)("MaterialQtyFormat").ToString()
        End Sub
    End Class

End Namespace
