Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPInvestigationBLL

        ''' <summary>
        ''' An empty or Nothing DoCode turns the doctor condition off through COALESCE. Otherwise
        ''' only investigations whose consultation was by that doctor are kept, ordered by request
        ''' date.
        ''' </summary>
        Public Function LoadInvestigations(ByVal OpnKey As Long, ByVal InvType As InvestigationDto.InvestigationType, ByVal Unused1 As Object, ByVal Unused2 As Object, ByVal Unused3 As Object, ByVal DoCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT i.reqdate AS ""reqdate"", i.procname AS ""PROCNAME"", i.description AS ""Description"", i.remarks AS ""Remarks"" FROM investigation i JOIN ip_consultation c ON c.opn_key = i.opn_key WHERE i.opn_key = @p0 AND (COALESCE(@p1, '') = '' OR c.do_code = @p1) ORDER BY i.reqdate", OpnKey, DoCode)
        End Function

        ''' <summary>
        ''' Uses the same filter as LoadInvestigations but repeats the consultation's
        ''' othrinvestigation text on every row. Because of the inner join, a consultation with no
        ''' investigation rows returns nothing, that text included.
        ''' </summary>
        Public Function LoadInvestigationsDisplay(ByVal OpnKey As Long, ByVal InvType As InvestigationDto.InvestigationType, ByVal Unused1 As Object, ByVal Unused2 As Object, ByVal Unused3 As Object, ByVal DoCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT c.othrinvestigation AS ""OTHRINVESTIGATION"", i.procname AS ""PROCNAME"", i.reqdate AS ""REQDATE"", i.description AS ""Description"", i.remarks AS ""Remarks"" FROM investigation i JOIN ip_consultation c ON c.opn_key = i.opn_key WHERE i.opn_key = @p0 AND (COALESCE(@p1, '') = '' OR c.do_code = @p1) ORDER BY i.reqdate", OpnKey, DoCode)
        End Function

    End Class
End Namespace
