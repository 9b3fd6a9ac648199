' Stand-in for the POS suite's pRoMiSeUtil library (not to be had here): its date helper.
Namespace pRoMiSeUtil
    Public Module pRoMiSeUtil
        ''' <summary>The date as a quoted SQL literal, 'yyyy-MM-dd', ready to splice into SQL.</summary>
        Public Function FormatDateForMySQL(ByVal value As Date) As String
            Return "'" & value.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & "'"
        End Function
    End Module
End Namespace
