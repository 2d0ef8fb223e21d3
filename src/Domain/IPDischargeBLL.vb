Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPDischargeBLL

        Public Function LoadDischargeDiagnosis(ByVal PtNo As String, ByVal ReportType As Integer, ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDischargeStatus(ByVal PtNo As String, ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadCauseofDeath(ByVal PtNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
