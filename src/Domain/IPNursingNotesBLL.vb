Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPNursingNotesBLL

        ''' <summary>
        ''' FromDate is an inclusive lower bound. Date and time come back as preformatted text, so
        ''' sorting must rely on the SQL ORDER BY. Notes with no matching user keep a null UseName.
        ''' </summary>
        Public Function GetNursingNotes(ByVal IpNo As String, ByVal FromDate As Date, ByVal Mode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT to_char(n.nursingnote_date, 'DD/MM/YYYY HH12:MI AM') AS ""NursingNote_Date"", n.planof_action AS ""Planof_Action"", to_char(n.nursingnote_date, 'HH12:MI AM') AS ""NursingNote_Time"", n.nursing_note AS ""Nursing_Note"", u.us_name AS ""UseName"" FROM nursing_note n LEFT JOIN users u ON u.us_code = n.us_code WHERE n.ip_no = @p0 AND n.nursingnote_date >= @p1 ORDER BY n.nursingnote_date", IpNo, FromDate)
        End Function

    End Class
End Namespace
