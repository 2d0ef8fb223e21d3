' Lists a patient's outpatient visits as a DataTable, newest first.
Namespace Cylaza.Mediware.CAS.Domain
    Public Class OpConsultBLL

        Public Function GetOpVisits(ByVal PtNo As String, ByVal Unused1 As String, ByVal Unused2 As Integer) As DataTable
            ' PtNo is cast to bigint in SQL, so non-numeric text makes the query fail.
            Return DataAccess.GetDataTable("SELECT opn_key AS ""OPN_KEY"", vsd_date AS ""VisitDate"" FROM visit WHERE pt_no = CAST(@p0 AS bigint) ORDER BY vsd_date DESC", PtNo)
        End Function

    End Class
End Namespace
