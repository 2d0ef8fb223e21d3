Namespace Cylaza.Mediware.CAS.Domain
    Public Class PatientBLL

        Public Function GetPatientById(ByVal PtNo As String, ByVal Mode As String, ByVal Unused1 As String, ByVal Unused2 As String, ByVal Unused3 As String) As DataTable
            ' PtAge joins the non-zero year, month and day parts with spaces. For example, ages 5,
            ' 0 and 12 give "5Y 12D": NULLIF turns a zero into null, null || 'Y' stays null, and
            ' concat_ws skips nulls. The lateral join adds only the latest admission by admitdate,
            ' or nulls when there is none. PtNo is cast to bigint, so a non-numeric value makes
            ' the query fail.
            Return DataAccess.GetDataTable("SELECT p.*, u.us_name AS ""UserName"", concat_ws(' ', NULLIF(p.ptn_yearage, 0) || 'Y', NULLIF(p.ptn_monthage, 0) || 'M', NULLIF(p.ptn_dayage, 0) || 'D') AS ""PtAge"", a.ip_no AS ""IP_NO"", a.admitdate AS ""ADMITDATE"" FROM patient p LEFT JOIN users u ON u.us_code = p.us_code LEFT JOIN LATERAL (SELECT ip_no, admitdate FROM admission WHERE pt_no = p.pt_no ORDER BY admitdate DESC LIMIT 1) a ON true WHERE p.pt_no = CAST(@p0 AS bigint)", PtNo)
        End Function

        Public Function GetPatientList(ByVal Filter As String) As DataTable
            ' Filter is placed after WHERE as it stands, so it must be a complete SQL condition on
            ' the patient table.
            Return DataAccess.GetDataTable("SELECT * FROM patient WHERE " & Filter)
        End Function

    End Class
End Namespace
