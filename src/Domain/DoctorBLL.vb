Namespace Cylaza.Mediware.CAS.Domain
    Public Class DoctorBLL

        Public Function GetDatatable(ByVal Filter As String, ByVal Unused1 As String, ByVal Unused2 As String, ByVal Unused3 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
