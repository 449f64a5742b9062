' Stand-in for the ADODB COM library (no COM here): fileResponseReport creates a Recordset and
' uses nothing of it, so the class has no members.
Namespace ADODB
    Public Class Recordset
    End Class
End Namespace
