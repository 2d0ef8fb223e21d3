Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPDischargeBLL

        ''' <summary>
        ''' Rows are selected by IpNo alone and ordered by ipd_slno. icd_type comes back under the
        ''' alias odn_report.
        ''' </summary>
        Public Function LoadDischargeDiagnosis(ByVal PtNo As String, ByVal ReportType As Integer, ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT g.icd_type AS ""odn_report"", g.icd_code AS ""ICD_CODE"", i.icc_desc AS ""ICC_DESC"" FROM ip_diagnosis g JOIN icd i ON i.icd_code = g.icd_code WHERE g.ip_no = @p0 ORDER BY g.ipd_slno", IpNo)
        End Function

        ''' <summary>
        ''' Returns zero rows when no admission has this ip_no.
        ''' </summary>
        Public Function LoadDischargeStatus(ByVal PtNo As String, ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT disstatus AS ""disstatus"" FROM admission WHERE ip_no = @p0", IpNo)
        End Function

        ''' <summary>
        ''' PtNo is cast to bigint inside SQL, so non-numeric text makes the query throw, while
        ''' Nothing (bound as DBNull) matches nothing.
        ''' </summary>
        Public Function LoadCauseofDeath(ByVal PtNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT c.ic_code AS ""IC_CODE"", i.icc_desc AS ""ICC_DESC"" FROM cause_of_death c JOIN icd i ON i.icd_code = c.ic_code WHERE c.pt_no = CAST(@p0 AS bigint) ORDER BY c.ic_code", PtNo)
        End Function

    End Class
End Namespace
