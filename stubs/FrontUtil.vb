' Stand-in for the POS suite's FrontUtil library (not to be had here): the front program's
' shared record of the staff member logged in, which the host sets.
Namespace FrontUtil
    Public Class clsUtilData
        Public Class POSStaffData
            Public Shared iStaffID As Integer
        End Class
    End Class
End Namespace
