Namespace Global.pRoMiSeUtil
    Public Module pRoMiSeUtil
        ''' <summary>
        ''' Yields the date as single-quoted yyyy-MM-dd text, ready to splice into SQL.
        ''' </summary>
        Public Function FormatDateForMySQL(ByVal dDate As Date) As String
            Return "'" & dDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "'"
        End Function
    End Module
End Namespace
