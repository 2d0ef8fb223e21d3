Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientBLL

        Public Function GetPatientById(ByVal PtNo As String, ByVal Mode As String, ByVal Unused1 As String, ByVal Unused2 As String, ByVal Unused3 As String) As DataTable
            Return DataAccess.GetDataTable("SELECT p.*, u.us_name AS ""UserName"" FROM patient p LEFT JOIN users u ON u.us_code = p.us_code WHERE p.pt_no = CAST(@p0 AS bigint)", PtNo)
        End Function

        Public Function GetPatientList(ByVal Filter As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
