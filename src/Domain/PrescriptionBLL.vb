Namespace Cylaza.Mediware.CAS.Domain
    Public Class PrescriptionBLL

        Public Function LoadERMedforPR(ByVal PtNo As String, ByVal VisitDate As String, ByVal OpnKey As String) As DataTable
            ' VisitDate is compared as text with the visit date formatted DD/MM/YYYY, so it must
            ' use that exact form with leading zeros. An empty OpnKey becomes null through NULLIF,
            ' which drops the visit-key test and returns the medicines from every visit of the
            ' patient on that day. Rows come out in edit-time order.
            Return DataAccess.GetDataTable("SELECT e.edittime AS ""EditTime"", concat_ws(' ', m.medicinename, m.strength) AS ""FullMedicineName"", e.dosage AS ""Dosage"", e.route AS ""Route"", d.doc_name AS ""OrderedDoc"", e.checkedby AS ""CheckedBy"", e.givenby AS ""GivenBy"", e.giventime AS ""GivenTime"" FROM er_medicine e JOIN visit v ON v.opn_key = e.opn_key JOIN medicine m ON m.itemcode = e.itemcode LEFT JOIN doctor d ON d.do_code = e.do_code WHERE v.pt_no = CAST(@p0 AS bigint) AND to_char(v.vsd_date, 'DD/MM/YYYY') = @p1 AND (NULLIF(@p2, '') IS NULL OR CAST(v.opn_key AS text) = @p2) ORDER BY e.edittime", PtNo, VisitDate, OpnKey)
        End Function

    End Class
End Namespace
