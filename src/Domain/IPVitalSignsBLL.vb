Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPVitalSignsBLL

        Public Function GetIPPatientVitals(ByVal IpNo As String, ByVal FromDate As Date, ByVal Unused As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetVitalsForAdmHistory(ByVal IpNo As String, ByVal Count As Integer, ByVal Flag As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
