Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPVitalSignsBLL

        ''' <summary>
        ''' FarenHeat is derived as temperature×9/5+32, rounded to one decimal (37 gives 98.6) and
        ''' null when temperature is null. FromDate is inclusive, and rows come oldest first.
        ''' </summary>
        Public Function GetIPPatientVitals(ByVal IpNo As String, ByVal FromDate As Date, ByVal Unused As String) As DataTable
            Return DataAccess.GetDataTable("SELECT vtd_date AS ""VTD_DATE"", sbp AS ""SBP"", dbp AS ""DBP"", pulse AS ""Pulse"", temperature AS ""Temperature"", round(temperature * 9 / 5 + 32, 1) AS ""FarenHeat"", respiration AS ""Respiration"", spo2 AS ""SPO2"", pco2 AS ""PCO2"", cvp AS ""CVP"", etco2 AS ""ETCO2"", hco3 AS ""HCO3"", ph AS ""PH"", fhs AS ""FHS"", vtn_hc AS ""VTN_HC"", vtn_apgar AS ""VTN_APGAR"", vtn_abdomgirth AS ""VTN_ABDOMGIRTH"", bowelwash AS ""BowelWash"" FROM vitals WHERE ip_no = @p0 AND vtd_date >= @p1 ORDER BY vtd_date", IpNo, FromDate)
        End Function

        ''' <summary>
        ''' Ascending vtd_date with LIMIT returns the earliest Count readings, not the latest.
        ''' Respiration, pulse, temperature and weight become empty text when null, while SBP, DBP
        ''' and FarenHeat stay null. A negative Count makes PostgreSQL reject the LIMIT.
        ''' </summary>
        Public Function GetVitalsForAdmHistory(ByVal IpNo As String, ByVal Count As Integer, ByVal Flag As String) As DataTable
            Return DataAccess.GetDataTable("SELECT COALESCE(CAST(respiration AS varchar), '') AS ""Respiration"", COALESCE(CAST(pulse AS varchar), '') AS ""Pulse"", sbp AS ""SBP"", dbp AS ""DBP"", COALESCE(CAST(temperature AS varchar), '') AS ""Temperature"", round(temperature * 9 / 5 + 32, 1) AS ""FarenHeat"", COALESCE(CAST(weight AS varchar), '') AS ""WEIGHT"" FROM vitals WHERE ip_no = @p0 ORDER BY vtd_date LIMIT @p1", IpNo, Count)
        End Function

    End Class
End Namespace
