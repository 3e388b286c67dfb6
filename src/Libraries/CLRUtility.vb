Namespace CLRUtility

    ' Purpose  : วันที่ในรูปแบบ literal ของ SQL เช่น '2026-12-15'
    Public Class Utilitys

        ''' <summary>
        ''' Invariant culture keeps the yyyy-MM-dd digits fixed whatever the server's culture, and
        ''' the added single quotes make the result a ready SQL literal.
        ''' </summary>
        Public Shared Function FormatDate(ByVal d As Date) As String
            Return "'" & d.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>
        ''' Same as FormatDate, but keeps the time on a 24-hour clock.
        ''' </summary>
        Public Shared Function FormatDateTime(ByVal d As Date) As String
            Return "'" & d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        End Function
    End Class

End Namespace
