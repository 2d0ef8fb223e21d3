' Lists an admission's diagnoses with their ICD descriptions as a DataTable, in entry order.
Namespace Cylaza.Mediware.CAS.Domain
    Public Class IpDiagnosisBLL

        Public Function GetAllDiagnosis(ByVal IpNo As String, ByVal PtNo As String) As DataTable
            ' The inner join drops any diagnosis whose ICD code has no row in icd.
            Return DataAccess.GetDataTable("SELECT g.icd_type AS ""ICD_TYPE"", g.icd_code AS ""ICD_CODE"", i.icc_desc AS ""ICD_DESC"", i.icc_orgicdcode AS ""ICC_ORGICDCODE"" FROM ip_diagnosis g JOIN icd i ON i.icd_code = g.icd_code WHERE g.ip_no = @p0 ORDER BY g.ipd_slno", IpNo)
        End Function

    End Class
End Namespace
