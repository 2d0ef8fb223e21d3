Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' Read-only queries for admission and bedside records; each method runs one SELECT, or one of
    ''' three for the Braden scores, and returns its rows with fixed column aliases. Patient numbers
    ''' arrive as strings and are cast to bigint in SQL, so non-numeric text throws there. Admission
    ''' keys (ip_no) are compared as text.
    ''' </summary>
    Public Class InPatientBLL

        ''' <summary>
        ''' Lists a patient's visits oldest first. The inner joins drop any visit whose doctor or
        ''' department code has no matching row.
        ''' </summary>
        Public Function GetPatientVisitListForPrint(ByVal PatNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT v.vsd_date AS ""VisitDate"", dp.dep_name AS ""DEPARTMENTName"", d.doc_name AS ""DoctorName"" FROM visit v JOIN doctor d ON d.do_code = v.do_code JOIN department dp ON dp.dep_code = v.dep_code WHERE v.pt_no = CAST(@p0 AS bigint) ORDER BY v.vsd_date", PatNo)
        End Function

        ''' <summary>
        ''' An empty or Nothing IpNo returns every admission of the patient; otherwise only that
        ''' admission is returned. Rows come oldest first.
        ''' </summary>
        Public Function GetPatientAdmissonsListForPrint(ByVal PatNo As String, ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT a.ip_no AS ""IP_NO"", a.admitdate AS ""AdmissionDate"", a.dischargedate AS ""DischargeDate"", dp.dep_name AS ""DEPARTMENTName"", d.doc_name AS ""DoctorName"" FROM admission a JOIN doctor d ON d.do_code = a.do_code JOIN department dp ON dp.dep_code = a.dep_code WHERE a.pt_no = CAST(@p0 AS bigint) AND (COALESCE(@p1, '') = '' OR a.ip_no = @p1) ORDER BY a.admitdate", PatNo, IpNo)
        End Function

        ''' <summary>
        ''' Gives one row for an admission whose patient, doctor and department all exist;
        ''' patient_type is optional. PtAge drops zero parts because NULLIF yields null and
        ''' concat_ws skips nulls, so 30 years, 0 months and 5 days gives "30Y 5D", and all zeros
        ''' give an empty string. REC_DESC carries kinrelation and PTC_RELATION carries nextofkin.
        ''' </summary>
        Public Function GetPatientDataForAdmissionPrint(ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT p.ptc_ptname AS ""PatientName"", p.ptc_sex AS ""PTC_SEX"", p.ptn_yearage AS ""ptn_YearAge"", p.ptn_monthage AS ""ptn_MonthAge"", p.ptn_dayage AS ""ptn_Dayage"", p.ptd_dob AS ""PTD_DOB"", concat_ws(' ', NULLIF(p.ptn_yearage, 0) || 'Y', NULLIF(p.ptn_monthage, 0) || 'M', NULLIF(p.ptn_dayage, 0) || 'D') AS ""PtAge"", p.religion AS ""RELIGION"", p.occupation AS ""OCCUPATION"", a.iprefdoctor AS ""IPRefDoctor"", p.marritalstatus AS ""MARRITALSTATUS"", p.kinrelation AS ""REC_DESC"", p.nextofkin AS ""PTC_RELATION"", t.ptc_desc AS ""PTC_DESC"", p.ptc_loadd1 AS ""PTC_LOADD1"", p.ptc_loadd2 AS ""PTC_LOADD2"", p.ptc_loadd3 AS ""PTC_LOADD3"", p.ptc_loadd4 AS ""PTC_LOADD4"", p.ptc_lopin AS ""PTC_LOPIN"", a.bdc_no AS ""BedNo"", d.doc_name AS ""DoctorName"", a.roomtype AS ""RoomType"", a.admitdate AS ""AdmitDate"", dp.dep_name AS ""Dep"", a.specialty AS ""SPECIALTY"", to_char(a.admitdate, 'DD/MM/YYYY') AS ""AdmitDateOnly"", to_char(a.admitdate, 'HH12:MI AM') AS ""AdmitTimeOnly"", p.ptc_lophone AS ""PTC_LOPHONE"" FROM admission a JOIN patient p ON p.pt_no = a.pt_no JOIN doctor d ON d.do_code = a.do_code JOIN department dp ON dp.dep_code = a.dep_code LEFT JOIN patient_type t ON t.ptcode = p.ptcode WHERE a.ip_no = @p0", IpNo)
        End Function

        ''' <summary>
        ''' DoCode is the admitting doctor's code, the same kind of value LoadInvestigations accepts
        ''' as its doctor filter. Zero rows come back if the admission, patient or doctor is
        ''' missing.
        ''' </summary>
        Public Function GetInPatientInfo(ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT p.pt_no AS ""PatientNo"", p.ptc_ptname AS ""PatientName"", p.ptc_sex AS ""Sex"", p.ptn_yearage AS ""YearAge"", p.ptn_monthage AS ""MonthAge"", p.ptn_dayage AS ""DayAge"", p.ptd_dob AS ""PTD_DOB"", p.ptc_loadd1 AS ""address1"", p.ptc_loadd2 AS ""address2"", p.ptc_loadd3 AS ""address3"", a.admitdate AS ""AdmitDate"", a.bdc_no AS ""BedNo"", d.doc_name AS ""DoctorName"", a.do_code AS ""DoCode"" FROM admission a JOIN patient p ON p.pt_no = a.pt_no JOIN doctor d ON d.do_code = a.do_code WHERE a.ip_no = @p0", IpNo)
        End Function

        ''' <summary>
        ''' Newest admission first. Each row's IP_NO and AdmitDate are the pair the treatment
        ''' summary methods take.
        ''' </summary>
        Public Function GetPatientAdmissonsList(ByVal PtNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT ip_no AS ""IP_NO"", admitdate AS ""AdmitDate"" FROM admission WHERE pt_no = CAST(@p0 AS bigint) ORDER BY admitdate DESC", PtNo)
        End Function

        ''' <summary>
        ''' The admission is matched by patient and exact admitdate equality, so AdmitDate must
        ''' equal the stored timestamp, not just its day. An empty IpNo keeps history rows from
        ''' every admission at that instant. There is no ORDER BY, so row order is unspecified.
        ''' </summary>
        Public Function GetPatient_AdmissionTreatmentSummary(ByVal PtNo As String, ByVal AdmitDate As Date, ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT a.bdc_no AS ""BDC_NO"", h.complaints AS ""Complaints"", h.history AS ""History"", h.ahn_respiration AS ""AHN_RESPIRATION"", h.ahn_pulse AS ""AHN_PULSE"", h.ahn_sbp AS ""AHN_SBP"", h.ahn_dbp AS ""AHN_DBP"", h.ahn_temprature AS ""AHN_TEMPRATURE"", h.ahn_weight AS ""AHN_WEIGHT"", h.generalexam AS ""GeneralExam"", h.diagnosis AS ""Diagnosis"", h.ahc_isolation AS ""AHC_ISOLATION"", h.ahc_vitalsign AS ""AHC_VITALSIGN"", h.ahc_diet AS ""AHC_DIET"", h.ahc_activity AS ""AHC_ACTIVITY"", h.ahc_plan AS ""AHC_PLAN"", h.ahn_cost AS ""AHN_COST"", d.doc_name AS ""Doc_name"", h.do_code AS ""DO_CODE"", h.ahd_entrydate AS ""AHD_ENTRYDATE"" FROM admission_history h JOIN admission a ON a.ip_no = h.ip_no LEFT JOIN doctor d ON d.do_code = h.do_code WHERE a.pt_no = CAST(@p0 AS bigint) AND a.admitdate = @p1 AND (COALESCE(@p2, '') = '' OR h.ip_no = @p2)", PtNo, AdmitDate, IpNo)
        End Function

        ''' <summary>
        ''' Unpivots each history row into nine labelled texts through LATERAL VALUES and keeps only
        ''' the labels that have an admission_setting row. Example: settings Complaints=1 and Plan=2
        ''' yield two rows, the complaints text with EDN_SLNO 1 and the plan text with EDN_SLNO 2.
        ''' Null texts still produce a row, and duplicate setting labels duplicate rows.
        ''' </summary>
        Public Function GetPatient_AdmissionTreatmentSummaryGastro(ByVal PtNo As String, ByVal AdmitDate As Date, ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT s.asn_ednslno AS ""EDN_SLNO"", v.icc_data AS ""ICC_DATA"", d.doc_name AS ""Doc_name"", h.do_code AS ""DO_CODE"", h.ahd_entrydate AS ""ICD_ENTDATE"" FROM admission_history h JOIN admission a ON a.ip_no = h.ip_no CROSS JOIN LATERAL (VALUES ('Complaints', h.complaints), ('History', h.history), ('Assessment', h.diagnosis), ('Isolation', h.ahc_isolation), ('Vitals', h.ahc_vitalsign), ('Diet', h.ahc_diet), ('Activity', h.ahc_activity), ('Plan', h.ahc_plan), ('GenExam', h.generalexam)) v(asc_desc, icc_data) JOIN admission_setting s ON s.asc_desc = v.asc_desc LEFT JOIN doctor d ON d.do_code = h.do_code WHERE a.pt_no = CAST(@p0 AS bigint) AND a.admitdate = @p1 AND (COALESCE(@p2, '') = '' OR h.ip_no = @p2) ORDER BY s.asn_ednslno", PtNo, AdmitDate, IpNo)
        End Function

        ''' <summary>
        ''' Zero rows come back if the admission, patient or doctor is missing.
        ''' </summary>
        Public Function GetInPatientADDITIONALInfo(ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT p.ptc_bloodgroup AS ""BloodGroup"", p.ptc_nationality AS ""Nationality"", p.marritalstatus AS ""MaritalStatus"", p.religion AS ""Religion"", d.doc_name AS ""Doctor"" FROM admission a JOIN patient p ON p.pt_no = a.pt_no JOIN doctor d ON d.do_code = a.do_code WHERE a.ip_no = @p0", IpNo)
        End Function

        ''' <summary>
        ''' Assessments of the given type for one admission come newest ia_slno first, so row 0 is
        ''' the latest. NAC_ORDDOCODE holds the ordering doctor's name, not the code, and a missing
        ''' doctor or user leaves nulls.
        ''' </summary>
        Public Function GetIPinitialAssessment(ByVal IpNo As String, ByVal AssessmentType As String) As DataTable
            Return DataAccess.GetDataTable("SELECT a.admissiondiagonisedesc AS ""AdmissionDiagoniseDesc"", a.prehistorydesc AS ""PreHistoryDesc"", a.dischargediagonisedesc AS ""DischargeDiagoniseDesc"", a.nac_ambstatus AS ""NAC_AMBSTATUS"", a.nac_appearance AS ""NAC_APPEARANCE"", a.nac_allergy AS ""NAC_ALLERGY"", a.nac_infect AS ""NAC_INFECT"", a.nac_isolation AS ""NAC_ISOLATION"", a.nac_restraint AS ""NAC_RESTRAINT"", d.doc_name AS ""NAC_ORDDOCODE"", a.nac_consentof AS ""NAC_CONSENTOF"", a.nac_vulner AS ""NAC_VULNER"", a.nan_bradenscore AS ""NAN_BRADENSCORE"", a.nan_painscore AS ""NAN_PAINSCORE"", a.nac_orientedto AS ""NAC_ORIENTEDTO"", a.nan_comascore AS ""NAN_COMASCORE"", a.nac_nutritype AS ""NAC_NUTRITYPE"", a.nac_nutricat AS ""NAC_NUTRICAT"", a.nac_nutricatrem AS ""NAC_NUTRICATREM"", a.nac_feed AS ""NAC_FEED"", a.nac_hygiene AS ""NAC_HYGIENE"", a.nac_elimination AS ""NAC_ELIMINATION"", a.nac_rehabpattern AS ""NAC_REHABPATTERN"", a.nac_vitals AS ""NAC_VITALS"", a.nac_fluidbal AS ""NAC_FLUIDBAL"", a.nac_recreation AS ""NAC_RECREATION"", a.nac_habits AS ""NAC_HABITS"", a.nac_presenceof AS ""NAC_PRESENCEOF"", a.nac_valuables AS ""NAC_VALUABLES"", a.nac_educate AS ""NAC_EDUCATE"", a.nac_educaterem AS ""NAC_EDUCATEREM"", a.nac_referal AS ""NAC_REFERAL"", a.nac_refdet AS ""NAC_REFDET"", u.us_name AS ""USER_NAME"" FROM initial_assessment a LEFT JOIN doctor d ON d.do_code = a.nac_orddocode LEFT JOIN users u ON u.us_code = a.us_code WHERE a.ip_no = @p0 AND a.nac_type = @p1 ORDER BY a.ia_slno DESC", IpNo, AssessmentType)
        End Function

        Public Function GetIPBARDENdates(ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT DISTINCT CAST(br_date AS date) AS ""BR_DATE"" FROM (SELECT br_date FROM braden_score WHERE ip_no = @p0 UNION ALL SELECT br_date FROM braden_intervention WHERE ip_no = @p0 UNION ALL SELECT br_date FROM braden_turning WHERE ip_no = @p0) b ORDER BY 1 DESC", IpNo)
        End Function

        ''' <summary>
        ''' FieldName picks the source table. "TURNDESC" reads the turning table matched on
        ''' turndesc, "NUR_DESC" reads the intervention table matched on nur_desc, and any other
        ''' value, Nothing included, reads the score table matched on brn_desc. Category is the
        ''' description to match. BrDate is compared by calendar day and Shift exactly.
        ''' </summary>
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

        ''' <summary>
        ''' Returns every pain assessment of the admission in no stated order. Each row's pan_slno
        ''' and pan_cnt are the pair GetIPpainMedicines expects.
        ''' </summary>
        Public Function GetIPpainAssessment(ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT p.pan_slno AS ""pan_slno"", p.pan_cnt AS ""pan_cnt"", p.pad_takendate AS ""pad_takendate"", p.pan_painscore AS ""pan_PainScore"", p.pad_takentimeintervention AS ""pad_takentimeIntervention"", p.pan_painscoreintervention AS ""pan_PainScoreIntervention"", p.pac_complication AS ""pac_complication"", u.us_name AS ""USC_NAME"" FROM pain_assessment p LEFT JOIN users u ON u.us_code = p.us_code WHERE p.ip_no = @p0", IpNo)
        End Function

        ''' <summary>
        ''' Medicines are looked up by pan_slno; pan_cnt is checked against the joined assessment. A
        ''' medicine appears once for each assessment row sharing that pan_slno and pan_cnt.
        ''' </summary>
        Public Function GetIPpainMedicines(ByVal PainSlno As Integer, ByVal PainCnt As Integer) As DataTable
            Return DataAccess.GetDataTable("SELECT m.medicinename AS ""ITC_DESC"" FROM pain_medicine pm JOIN pain_assessment p ON p.pan_slno = pm.pan_slno JOIN medicine m ON m.itemcode = pm.itemcode WHERE pm.pan_slno = @p0 AND p.pan_cnt = @p1", PainSlno, PainCnt)
        End Function

        ''' <summary>
        ''' Joins users twice: once for the recorder (USC_NAME) and once for the verifier
        ''' (VERFIEDUSER), either of which may be null. RES_TIME is the reading's time as 12-hour
        ''' text.
        ''' </summary>
        Public Function GetIPBloodSugarDetails(ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT b.bsc_date AS ""BSC_DATE"", b.time_type AS ""TIME_TYPE"", to_char(b.bsc_date, 'HH12:MI AM') AS ""RES_TIME"", b.blood_sugar AS ""BLOOD_SUGAR"", b.urine_keto AS ""URINE_KETO"", b.insu_type AS ""INSU_TYPE"", b.insu_dose AS ""INSU_DOSE"", u.us_name AS ""USC_NAME"", v.us_name AS ""VERFIEDUSER"" FROM blood_sugar b LEFT JOIN users u ON u.us_code = b.us_code LEFT JOIN users v ON v.us_code = b.verified_us_code WHERE b.ip_no = @p0", IpNo)
        End Function

    End Class
End Namespace
