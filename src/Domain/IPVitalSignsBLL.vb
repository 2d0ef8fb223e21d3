Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPVitalSignsBLL

        Public Function GetIPPatientVitals(ByVal IpNo As String, ByVal FromDate As Date, ByVal Unused As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetVitalsForAdmHistory(ByVal IpNo As String, ByVal Count As Integer, ByVal Flag As String) As DataTable
            Return DataAccess.GetDataTable("SELECT COALESCE(CAST(respiration AS varchar), '') AS ""Respiration"", COALESCE(CAST(pulse AS varchar), '') AS ""Pulse"", sbp AS ""SBP"", dbp AS ""DBP"", COALESCE(CAST(temperature AS varchar), '') AS ""Temperature"", round(temperature * 9 / 5 + 32, 1) AS ""FarenHeat"", COALESCE(CAST(weight AS varchar), '') AS ""WEIGHT"" FROM vitals WHERE ip_no = @p0 ORDER BY vtd_date LIMIT @p1", IpNo, Count)
        End Function

    End Class
End Namespace
