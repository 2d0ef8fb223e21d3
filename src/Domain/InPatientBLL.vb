Namespace Cylaza.Mediware.CAS.Domain
    Public Class InPatientBLL

        Public Function GetPatientVisitListForPrint(ByVal PatNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT v.vsd_date AS ""VisitDate"", dp.dep_name AS ""DEPARTMENTName"", d.doc_name AS ""DoctorName"" FROM visit v JOIN doctor d ON d.do_code = v.do_code JOIN department dp ON dp.dep_code = v.dep_code WHERE v.pt_no = CAST(@p0 AS bigint) ORDER BY v.vsd_date", PatNo)
        End Function

        Public Function GetPatientAdmissonsListForPrint(ByVal PatNo As String, ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT a.ip_no AS ""IP_NO"", a.admitdate AS ""AdmissionDate"", a.dischargedate AS ""DischargeDate"", dp.dep_name AS ""DEPARTMENTName"", d.doc_name AS ""DoctorName"" FROM admission a JOIN doctor d ON d.do_code = a.do_code JOIN department dp ON dp.dep_code = a.dep_code WHERE a.pt_no = CAST(@p0 AS bigint) AND (COALESCE(@p1, '') = '' OR a.ip_no = @p1) ORDER BY a.admitdate", PatNo, IpNo)
        End Function

        Public Function GetPatientDataForAdmissionPrint(ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInPatientInfo(ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT p.pt_no AS ""PatientNo"", p.ptc_ptname AS ""PatientName"", p.ptc_sex AS ""Sex"", p.ptn_yearage AS ""YearAge"", p.ptn_monthage AS ""MonthAge"", p.ptn_dayage AS ""DayAge"", p.ptd_dob AS ""PTD_DOB"", p.ptc_loadd1 AS ""address1"", p.ptc_loadd2 AS ""address2"", COALESCE(p.ptc_loadd3, '') AS ""address3"", a.admitdate AS ""AdmitDate"", a.bdc_no AS ""BedNo"", d.doc_name AS ""DoctorName"", a.do_code AS ""DoCode"" FROM admission a JOIN patient p ON p.pt_no = a.pt_no JOIN doctor d ON d.do_code = a.do_code WHERE a.ip_no = @p0", IpNo)
        End Function

        Public Function GetPatientAdmissonsList(ByVal PtNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT ip_no AS ""IP_NO"", admitdate AS ""AdmitDate"" FROM admission WHERE pt_no = CAST(@p0 AS bigint) ORDER BY admitdate DESC", PtNo)
        End Function

        Public Function GetPatient_AdmissionTreatmentSummary(ByVal PtNo As String, ByVal AdmitDate As Date, ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatient_AdmissionTreatmentSummaryGastro(ByVal PtNo As String, ByVal AdmitDate As Date, ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInPatientADDITIONALInfo(ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT p.ptc_bloodgroup AS ""BloodGroup"", p.ptc_nationality AS ""Nationality"", p.marritalstatus AS ""MaritalStatus"", p.religion AS ""Religion"", d.doc_name AS ""Doctor"" FROM admission a JOIN patient p ON p.pt_no = a.pt_no JOIN doctor d ON d.do_code = a.do_code WHERE a.ip_no = @p0", IpNo)
        End Function

        Public Function GetIPinitialAssessment(ByVal IpNo As String, ByVal AssessmentType As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIPBARDENdates(ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DISTINCT CAST(br_date AS date) AS ""BR_DATE"" FROM (SELECT br_date FROM braden_score WHERE ip_no = @p0 UNION ALL SELECT br_date FROM braden_intervention WHERE ip_no = @p0 UNION ALL SELECT br_date FROM braden_turning WHERE ip_no = @p0) b ORDER BY 1 DESC", IpNo)
        End Function

        Public Function GetIPBARDENcategoryScore(ByVal IpNo As String, ByVal BrDate As Date, ByVal Shift As String, ByVal Category As String, ByVal FieldName As String) As DataTable
            Select Case FieldName
                Case "TURNDESC"
                    Return DataAccess.GetDataTable("SELECT turndesc AS ""TURNDESC"", turn_2h AS ""TURN_2H"", turn_4h AS ""TURN_4H"", turn_6h AS ""TURN_6H"", turn_8h AS ""TURN_8H"", turn_10h AS ""TURN_10H"", turn_12h AS ""TURN_12H"" FROM braden_turning WHERE ip_no = @p0 AND CAST(br_date AS date) = CAST(@p1 AS date) AND br_shift = @p2 AND turndesc = @p3 ORDER BY br_date DESC", IpNo, BrDate, Shift, Category)
                Case "NUR_DESC"
                    Return DataAccess.GetDataTable("SELECT nur_score AS ""NUR_score"" FROM braden_intervention WHERE ip_no = @p0 AND CAST(br_date AS date) = CAST(@p1 AS date) AND br_shift = @p2 AND nur_desc = @p3 ORDER BY br_date DESC", IpNo, BrDate, Shift, Category)
                Case Else
                    Return DataAccess.GetDataTable("SELECT brn_score AS ""BRN_score"" FROM braden_score WHERE ip_no = @p0 AND CAST(br_date AS date) = CAST(@p1 AS date) AND br_shift = @p2 AND brn_desc = @p3 ORDER BY br_date DESC", IpNo, BrDate, Shift, Category)
            End Select
        End Function

        Public Function GetIPpainAssessment(ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT p.pan_slno AS ""pan_slno"", p.pan_cnt AS ""pan_cnt"", p.pad_takendate AS ""pad_takendate"", p.pan_painscore AS ""pan_PainScore"", p.pad_takentimeintervention AS ""pad_takentimeIntervention"", p.pan_painscoreintervention AS ""pan_PainScoreIntervention"", p.pac_complication AS ""pac_complication"", u.us_name AS ""USC_NAME"" FROM pain_assessment p LEFT JOIN users u ON u.us_code = p.us_code WHERE p.ip_no = @p0", IpNo)
        End Function

        Public Function GetIPpainMedicines(ByVal PainSlno As Integer, ByVal PainCnt As Integer) As DataTable
            Return DataAccess.GetDataTable("SELECT m.medicinename AS ""ITC_DESC"" FROM pain_medicine pm JOIN pain_assessment p ON p.pan_slno = pm.pan_slno JOIN medicine m ON m.itemcode = pm.itemcode WHERE pm.pan_slno = @p0 AND p.pan_cnt = @p1", PainSlno, PainCnt)
        End Function

        Public Function GetIPBloodSugarDetails(ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT b.bsc_date AS ""BSC_DATE"", b.time_type AS ""TIME_TYPE"", to_char(b.bsc_date, 'HH12:MI AM') AS ""RES_TIME"", b.blood_sugar AS ""BLOOD_SUGAR"", b.urine_keto AS ""URINE_KETO"", b.insu_type AS ""INSU_TYPE"", b.insu_dose AS ""INSU_DOSE"", u.us_name AS ""USC_NAME"", v.us_name AS ""VERFIEDUSER"" FROM blood_sugar b LEFT JOIN users u ON u.us_code = b.us_code LEFT JOIN users v ON v.us_code = b.verified_us_code WHERE b.ip_no = @p0", IpNo)
        End Function

    End Class
End Namespace
