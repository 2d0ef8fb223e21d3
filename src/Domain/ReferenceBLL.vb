Namespace Cylaza.Mediware.CAS.Domain
    Public Class ReferenceBLL

        Public Function GetPtDocReference(ByVal PtNo As String, ByVal IpNo As String) As DataTable
            ' The doctor table is joined twice, once for the target doctor and once for the
            ' requesting doctor. Because these are inner joins, a reference whose doctor code has
            ' no match is left out. An empty IpNo removes the IP filter.
            Return DataAccess.GetDataTable("SELECT r.vreqtodate AS ""VREQTODATE"", dt.doc_name AS ""DOCTORTONAME"", dr.doc_name AS ""ReqDocName"", r.visitremarks AS ""VISITREMARKS"", r.replyremark AS ""ReplyRemark"", r.reqtype AS ""ReqType"", r.visittype AS ""VISITTYPE"" FROM doctor_reference r JOIN doctor dt ON dt.do_code = r.doctorto_code JOIN doctor dr ON dr.do_code = r.reqdoc_code WHERE r.pt_no = CAST(@p0 AS bigint) AND (NULLIF(@p1, '') IS NULL OR r.ip_no = @p1)", PtNo, IpNo)
        End Function

    End Class
End Namespace
