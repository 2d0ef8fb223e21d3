Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPPrescriptionBLL

        ''' <summary>
        ''' Both OpnKey and IpNo must match the consultation. Rows are keyed by ItemCode for pairing
        ''' with GetMedicineRequestDisplay rows and come in md_slno order.
        ''' </summary>
        Public Function LoadMultiDosage(ByVal OpnKey As Long, ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT r.itemcode AS ""ItemCode"", d.mutidosagedesc AS ""mutidosagedesc"", d.period AS ""period"", d.periodtype AS ""periodtype"", d.dose AS ""dose"" FROM multi_dosage d JOIN medicine_request r ON r.mr_slno = d.mr_slno JOIN ip_consultation c ON c.opn_key = r.opn_key WHERE r.opn_key = @p0 AND c.ip_no = @p1 ORDER BY d.md_slno", OpnKey, IpNo)
        End Function

    End Class
End Namespace
