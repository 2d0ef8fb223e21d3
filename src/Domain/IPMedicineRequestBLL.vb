Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPMedicineRequestBLL

        ''' <summary>
        ''' Translates periodtype D, W, M and T into PeriodTypeDesc; any other code leaves it null.
        ''' The inner join drops requests whose itemcode has no medicine row.
        ''' </summary>
        Public Function GetMedicineRequest(ByVal OpnKey As Long, ByVal Unused As String, ByVal Flag As Boolean) As DataTable
            Return DataAccess.GetDataTable("SELECT r.reqdate AS ""reqdate"", r.dosage AS ""Dosage"", m.genericname AS ""GenericName"", m.medicinename AS ""MedicineName"", r.periodtype AS ""PeriodType"", r.period AS ""Period"", CASE r.periodtype WHEN 'D' THEN 'Days' WHEN 'W' THEN 'Weeks' WHEN 'M' THEN 'Months' WHEN 'T' THEN 'Till Discharge' END AS ""PeriodTypeDesc"", r.total_qty AS ""Total_Qty"", r.remarks AS ""Remarks"" FROM medicine_request r JOIN medicine m ON m.itemcode = r.itemcode WHERE r.opn_key = @p0 ORDER BY r.reqdate", OpnKey)
        End Function

        ''' <summary>
        ''' Repeats the consultation's advice on every row, casts multiplefreq to text, and adds
        ''' ItemCode, the key LoadMultiDosage rows also carry. The period mapping matches
        ''' GetMedicineRequest.
        ''' </summary>
        Public Function GetMedicineRequestDisplay(ByVal OpnKey As Long, ByVal Unused As String, ByVal Flag As Boolean) As DataTable
            Return DataAccess.GetDataTable("SELECT c.advice AS ""ADVICE"", r.reqdate AS ""REQDATE"", r.dosage AS ""Dosage"", m.genericname AS ""GenericName"", m.medicinename AS ""MedicineName"", r.multiplefreq::text AS ""MultipleFreq"", r.itemcode AS ""ItemCode"", r.frequency AS ""Frequency"", r.route AS ""Route"", r.periodtype AS ""PeriodType"", r.period AS ""Period"", CASE r.periodtype WHEN 'D' THEN 'Days' WHEN 'W' THEN 'Weeks' WHEN 'M' THEN 'Months' WHEN 'T' THEN 'Till Discharge' END AS ""PeriodTypeDesc"", r.remarks AS ""Remarks"", r.total_qty AS ""Total_Qty"", r.adv_status AS ""ADV_STATUS"" FROM medicine_request r JOIN medicine m ON m.itemcode = r.itemcode JOIN ip_consultation c ON c.opn_key = r.opn_key WHERE r.opn_key = @p0 ORDER BY r.reqdate", OpnKey)
        End Function

    End Class
End Namespace
