' Returns one admission's infusion and transfusion entries, with doctor and user names, as a
' report DataTable.
Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class InfusionTransfusionBLL

        Public Function GetInfusionTransfusionReport(ByVal Dto As InfusionTransfusionDto) As DataTable
            ' LEFT JOINs keep entries without a matching doctor or user, leaving those names null;
            ' rows sort by start time.
            Return DataAccess.GetDataTable("SELECT to_char(i.starttime, 'DD/MM/YYYY') AS ""Date"", i.itemlist AS ""ItemList"", d.doc_name AS ""DocName"", to_char(i.starttime, 'HH12:MI AM') AS ""StartTime"", to_char(i.endtime, 'HH12:MI AM') AS ""EndTime"", u.us_name AS ""UserName"" FROM infusion_transfusion i LEFT JOIN doctor d ON d.do_code = i.do_code LEFT JOIN users u ON u.us_code = i.us_code WHERE i.ip_no = @p0 ORDER BY i.starttime", Dto.IP_NO)
        End Function

    End Class
End Namespace
