Namespace Cylaza.Mediware.CAS.Domain
    Public Class IpDiagnosisBLL

        Public Function GetAllDiagnosis(ByVal IpNo As String, ByVal PtNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
