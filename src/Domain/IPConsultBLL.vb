Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPConsultBLL

        ''' <summary>
        ''' Pages are 1-based with 10 rows each, newest first. For example, PageIndex 3 gives OFFSET
        ''' 20, i.e. rows 21 to 30. PageIndex 0 or below makes LIMIT NULL, which returns all rows
        ''' from offset 0. The inner join drops consultations with no matching doctor.
        ''' </summary>
        Public Function EMR_IPAdmitList(ByVal IpNo As String, ByVal Unused1 As String, ByVal Unused2 As String, ByVal PageIndex As Double) As DataTable
            Return DataAccess.GetDataTable("SELECT c.vsd_date AS ""VSD_DATE"", c.opn_key AS ""OPN_KEY"", d.doc_name AS ""DOC_NAME"" FROM ip_consultation c JOIN doctor d ON d.do_code = c.do_code WHERE c.ip_no = @p0 ORDER BY c.vsd_date DESC LIMIT CASE WHEN @p1 > 0 THEN 10 END OFFSET CAST(GREATEST(@p1 - 1, 0) * 10 AS bigint)", IpNo, PageIndex)
        End Function

        ''' <summary>
        ''' Returns an empty-string DTO when opn_key has no row. COALESCE keeps both fields from
        ''' ever holding DBNull text, and only the first row is read.
        ''' </summary>
        Public Function GetIPConsultation(ByVal OpnKey As Long) As IPConsultDto
            Dim objConsult As New IPConsultDto
            Dim dt As DataTable = DataAccess.GetDataTable("SELECT COALESCE(othrinvestigation, '') AS ""IPOthrInvestigation"", COALESCE(advice, '') AS ""IPOthrAdvice"" FROM ip_consultation WHERE opn_key = @p0", OpnKey)
            If dt.Rows.Count > 0 Then
                objConsult.IPOthrInvestigation = dt.Rows(0)("IPOthrInvestigation").ToString()
                objConsult.IPOthrAdvice = dt.Rows(0)("IPOthrAdvice").ToString()
            End If
            Return objConsult
        End Function

    End Class
End Namespace
