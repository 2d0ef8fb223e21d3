' Builds the printable admission history, examination and treatment plan for an inpatient. It
' loads an HTML template from disk and replaces its bracketed placeholders with data from several
' BLL calls. Section serial numbers read from the admin settings pick which rows of the gastro
' admission treatment summary fill each section. Sections with no data are hidden through jQuery
' scripts registered by RunScript. The finished markup goes into PatientRecordDiv. The request
' must carry IP_NO and PT_NO, and any exception is only logged, which leaves the div unset.
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.IO
Imports System.Globalization
Imports System.Web

Partial Class PR_CallFroms
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills the whole record in one pass. Each Replace acts on the running HtmlCode string, so a
    ''' placeholder filled earlier can no longer be matched by a later step.
    ''' </summary>
    Private Sub LoadAdminHistPhycExamTreatmentGastro()
        Dim objGenFunctions As New GenFunction

        Try
            Dim ObjIpAdmBll As New InPatientBLL
            Dim dtInpatientInfo As New DataTable
            Dim DtMedTreatMd As New DataTable
            Dim HtmlCode As String = ""
            Dim ObjsettingsBLL As New SettingsBLL
            Dim objHospSettingsDto As New HospitalSettingsDto
            Dim DtAdmnSett As New DataTable
            Dim objIPVitalSignsBLL As New IPVitalSignsBLL

            ' Each section number stays 0 when no settings row names it, and its section then
            ' filters the summary on EDN_SLNO=0.
            Dim intASC_Compl As Long = 0
            Dim intASC_Hist As Long = 0
            Dim intASC_Assess As Long = 0
            Dim intASC_Iso As Long = 0
            Dim intASC_VSign As Long = 0
            Dim intASC_Diet As Long = 0
            Dim intASC_Activity As Long = 0
            Dim intASC_Plan As Long = 0
            Dim intASC_GenExam As Long = 0
            Dim dblApproxCost As Double = 0

            Dim objEMRIPDynamicPageGenerationBLL As New EMRIPDynamicPageGenerationBLL()
            DtAdmnSett = objEMRIPDynamicPageGenerationBLL.GetAdmnSettings()
            ' ASC_DESC is matched against fixed section names. If two rows share a name, the later
            ' row's ASN_EDNSLNO wins. The Cost entry is read from the same ASN_EDNSLNO column, but
            ' as a Double.
            For Each dr As DataRow In DtAdmnSett.Rows
                If dr("ASC_DESC") = "Complaints" Then
                    intASC_Compl = dr("ASN_EDNSLNO")
                ElseIf dr("ASC_DESC") = "History" Then
                    intASC_Hist = dr("ASN_EDNSLNO")
                ElseIf dr("ASC_DESC") = "Assessment" Then
                    intASC_Assess = dr("ASN_EDNSLNO")
                ElseIf dr("ASC_DESC") = "Isolation" Then
                    intASC_Iso = dr("ASN_EDNSLNO")
                ElseIf dr("ASC_DESC") = "Vitals" Then
                    intASC_VSign = dr("ASN_EDNSLNO")
                ElseIf dr("ASC_DESC") = "Diet" Then
                    intASC_Diet = dr("ASN_EDNSLNO")
                ElseIf dr("ASC_DESC") = "Activity" Then
                    intASC_Activity = dr("ASN_EDNSLNO")
                ElseIf dr("ASC_DESC") = "Plan" Then
                    intASC_Plan = dr("ASN_EDNSLNO")
                ElseIf dr("ASC_DESC") = "GenExam" Then
                    intASC_GenExam = dr("ASN_EDNSLNO")
                ElseIf dr("ASC_DESC") = "Cost" Then
                    dblApproxCost = dr("ASN_EDNSLNO")
                End If
            Next

            ' Hospital settings are used below only to choose between Celsius and Fahrenheit.
            objHospSettingsDto = ObjsettingsBLL.GetHospitalSettings

            Dim StreamFile As System.IO.FileInfo
            Dim StrFilepath As String
            ' The template is read from the Html folder under the site root. If the file is
            ' missing, the exception goes to the Catch block and no record is shown.
            StrFilepath = Server.MapPath("~") + "\Html\"
            StreamFile = New System.IO.FileInfo(StrFilepath + "HistoryExamnAndTreatPlan.html")
            Dim StrmRdr As System.IO.StreamReader = StreamFile.OpenText()
            ' Entities in the template file are decoded before any placeholder is replaced, so the
            ' template is stored in encoded form.
            HtmlCode = Server.HtmlDecode(StrmRdr.ReadToEnd())
            StrmRdr.Close()

            objGenFunctions.HospitalInformation(HtmlCode, "")

            ' The patient information block is inserted before the patient-specific placeholders
            ' are filled.
            HtmlCode = HtmlCode.Replace("[tableIPPatientInfo]", GenerateIpPatientInfo(""))

            ' Row 0 of this table is used throughout without a row check. An unknown IP_NO, or a
            ' missing one (where ToString fails on Nothing), therefore ends in the Catch block.
            dtInpatientInfo = ObjIpAdmBll.GetInPatientInfo(Request.QueryString("IP_NO").ToString)
            DtMedTreatMd = ObjIpAdmBll.GetPatient_AdmissionTreatmentSummaryGastro(Request.Item("PT_NO"), dtInpatientInfo.Rows(0)("AdmitDate"), Request.Item("IP_NO"))

            ' Fallback: when nothing is stored against this IP number, the summary is fetched
            ' again by patient number and admit date with an empty IP number.
            If DtMedTreatMd.Rows.Count = 0 Then
                DtMedTreatMd = ObjIpAdmBll.GetPatient_AdmissionTreatmentSummaryGastro(Request.Item("PT_NO"), dtInpatientInfo.Rows(0)("AdmitDate"), "")
            End If

            ' With no summary rows, only DivAdmission is hidden and every patient placeholder is
            ' left in the markup as it is.
            If DtMedTreatMd.Rows.Count > 0 Then

                If Not IsDBNull(dtInpatientInfo.Rows(0)("BedNo")) Then
                    HtmlCode = HtmlCode.Replace("[BED]", HttpUtility.HtmlEncode(Convert.ToString(dtInpatientInfo.Rows(0)("BedNo"))))
                Else
                    HtmlCode = HtmlCode.Replace("[BED]", "")
                End If


                ' String.Replace swaps every occurrence, so only the first matching row's text
                ' lands in the placeholder. For example, rows "A" then "B" give "A". A null
                ' ICC_DATA empties the placeholder and hides the table, but only when it is the
                ' first row.
                If DtMedTreatMd.Select("EDN_SLNO=" + intASC_Compl.ToString + "", "").Length > 0 Then
                    For Each drow As DataRow In DtMedTreatMd.Select("EDN_SLNO=" + intASC_Compl.ToString + "", "")
                        If Not IsDBNull(drow("ICC_DATA")) Then
                            HtmlCode = HtmlCode.Replace("[PresentComplaint]", HttpUtility.HtmlEncode(Convert.ToString(drow("ICC_DATA"))))
                        Else
                            HtmlCode = HtmlCode.Replace("[PresentComplaint]", "")
                            RunScript("$('#TblPresent').hide();", True)
                        End If
                    Next
                Else
                    RunScript("$('#TblPresent').hide();", True)
                End If

                ' Same first-row-wins fill as the complaint section, applied to the history
                ' placeholder and table.
                If DtMedTreatMd.Select("EDN_SLNO=" + intASC_Hist.ToString + "", "").Length > 0 Then
                    For Each drow As DataRow In DtMedTreatMd.Select("EDN_SLNO=" + intASC_Hist.ToString + "", "")
                        If Not IsDBNull(drow("ICC_DATA")) Then
                            HtmlCode = HtmlCode.Replace("[History]", HttpUtility.HtmlEncode(Convert.ToString(drow("ICC_DATA"))))
                        Else
                            HtmlCode = HtmlCode.Replace("[History]", "")
                            RunScript("$('#TblHistory').hide();", True)
                        End If
                    Next
                Else
                    RunScript("$('#TblHistory').hide();", True)
                End If

                ' The DtAdmnSett variable is reused for vitals, and only the first returned row is
                ' read.
                DtAdmnSett = objIPVitalSignsBLL.GetVitalsForAdmHistory(Request("Ip_No"), 10, "N")

                If DtAdmnSett.Rows.Count > 0 Then
                    If Not IsDBNull(DtAdmnSett.Rows(0)("Respiration")) Then
                        ' Vitals values are inserted through implicit string conversion, without
                        ' HTML encoding.
                        HtmlCode = HtmlCode.Replace("[RR]", DtAdmnSett.Rows(0)("Respiration"))
                    Else
                        HtmlCode = HtmlCode.Replace("[RR]", "")
                    End If

                    If Not IsDBNull(DtAdmnSett.Rows(0)("Pulse")) Then
                        HtmlCode = HtmlCode.Replace("[PULSE]", DtAdmnSett.Rows(0)("Pulse"))
                    Else
                        HtmlCode = HtmlCode.Replace("[PULSE]", "")
                    End If

                    ' Blood pressure is assembled from its parts. For example, SBP 120 and DBP 80
                    ' give "120/80", a null SBP with DBP 80 gives "/80", and both null give an
                    ' empty string.
                    Dim StrBPresult As String = ""

                    If Not IsDBNull(DtAdmnSett.Rows(0)("SBP")) Then
                        StrBPresult = DtAdmnSett.Rows(0)("SBP")
                    End If

                    If Not IsDBNull(DtAdmnSett.Rows(0)("DBP")) Then
                        StrBPresult = StrBPresult + "/" & DtAdmnSett.Rows(0)("DBP")
                    End If
                    HtmlCode = HtmlCode.Replace("[BP]", StrBPresult)

                    ' The unit setting picks both the column header and the source column:
                    ' Temperature when the setting is "C", otherwise FarenHeat.
                    If objHospSettingsDto.DefaultUnitOfTemp = "C" Then
                        HtmlCode = HtmlCode.Replace("[TEMP]", "TEMP(<sup>o</sup>C)")
                        If Not IsDBNull(DtAdmnSett.Rows(0)("Temperature")) Then
                            HtmlCode = HtmlCode.Replace("[TMP]", DtAdmnSett.Rows(0)("Temperature"))
                        Else
                            HtmlCode = HtmlCode.Replace("[TMP]", "")
                        End If
                    Else
                        HtmlCode = HtmlCode.Replace("[TEMP]", "TEMP(<sup>o</sup>F)")
                        If Not IsDBNull(DtAdmnSett.Rows(0)("FarenHeat")) Then
                            HtmlCode = HtmlCode.Replace("[TMP]", DtAdmnSett.Rows(0)("FarenHeat"))
                        Else
                            HtmlCode = HtmlCode.Replace("[TMP]", "")
                        End If
                    End If

                    If Not IsDBNull(DtAdmnSett.Rows(0)("WEIGHT")) Then
                        HtmlCode = HtmlCode.Replace("[WT]", DtAdmnSett.Rows(0)("WEIGHT"))
                    Else
                        HtmlCode = HtmlCode.Replace("[WT]", "")
                    End If

                    ' The vitals table is hidden only when every value is zero and BP is exactly
                    ' "0/0". Because And evaluates every operand, all the Val calls always run. A
                    ' null SBP or DBP makes StrBPresult differ from "0/0", so the table stays
                    ' visible.
                    If Val(DtAdmnSett.Rows(0)("Respiration")) = 0 And Val(DtAdmnSett.Rows(0)("Pulse")) = 0 And StrBPresult = "0/0" And Val(DtAdmnSett.Rows(0)("Temperature")) = 0 And Val(DtAdmnSett.Rows(0)("WEIGHT")) = 0 Then
                        RunScript("$('#TblVitals').hide();", True)
                    End If
                Else
                    RunScript("$('#TblVitals').hide();", True)
                End If


                ' The general examination section uses the same first-row-wins fill, and hides its
                ' table when there is no data.
                If DtMedTreatMd.Select("EDN_SLNO=" + intASC_GenExam.ToString + "", "").Length > 0 Then
                    For Each drow As DataRow In DtMedTreatMd.Select("EDN_SLNO=" + intASC_GenExam.ToString + "", "")
                        If Not IsDBNull(drow("ICC_DATA")) Then
                            HtmlCode = HtmlCode.Replace("[GENEXAM]", HttpUtility.HtmlEncode(Convert.ToString(drow("ICC_DATA"))))
                        Else
                            HtmlCode = HtmlCode.Replace("[GENEXAM]", "")
                            RunScript("$('#TblGenExam').hide();", True)
                        End If
                    Next
                Else
                    RunScript("$('#TblGenExam').hide();", True)
                End If

                Dim ObjIpDiagnosisBLL As New IpDiagnosisBLL
                ' DtAdmnSett is reused again, this time for the diagnosis list of this admission
                ' and patient.
                DtAdmnSett = ObjIpDiagnosisBLL.GetAllDiagnosis(Request("IP_no"), Request("PT_NO"))

                If DtAdmnSett.Rows.Count > 0 Then
                    Dim FormattedICD_Desc As String = ""
                    ' Diagnoses are joined with no separator between entries. A row with ICD_TYPE
                    ' 1 adds "? " before its text. A code and description appear only when both
                    ' are non-null, and ICC_ORGICDCODE is preferred over ICD_CODE when present.
                    For Each dr As DataRow In DtAdmnSett.Rows
                        If Not IsDBNull(dr("ICD_TYPE")) Then
                            If dr("ICD_TYPE") = 1 Then
                                FormattedICD_Desc &= "? "
                            End If
                        End If
                        If Not IsDBNull(dr("ICD_CODE")) And Not IsDBNull(dr("ICD_DESC")) Then
                            If Not IsDBNull(dr("ICC_ORGICDCODE")) Then
                                FormattedICD_Desc = FormattedICD_Desc & HttpUtility.HtmlEncode(Convert.ToString(dr("ICC_ORGICDCODE"))) & " - " & HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_DESC")))
                            Else
                                FormattedICD_Desc = FormattedICD_Desc & HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_CODE"))) & " - " & HttpUtility.HtmlEncode(Convert.ToString(dr("ICD_DESC")))
                            End If
                        End If

                    Next
                    ' Assessment note rows are appended after the diagnoses, each after a CRLF.
                    ' Every matching row is added here, unlike the single-row sections.
                    For Each drow As DataRow In DtMedTreatMd.Select("EDN_SLNO=" + intASC_Assess.ToString + "", "")
                        FormattedICD_Desc = FormattedICD_Desc & vbCrLf & HttpUtility.HtmlEncode(Convert.ToString(drow("ICC_DATA")))
                    Next
                    ' The result can still be empty when no row has both a code and a description,
                    ' no row has type 1, and there are no assessment notes.
                    If FormattedICD_Desc <> "" Then
                        HtmlCode = HtmlCode.Replace("[ASSESMENTDIAGNOSIS]", FormattedICD_Desc)
                    Else
                        HtmlCode = HtmlCode.Replace("[ASSESMENTDIAGNOSIS]", "")
                        RunScript("$('#TblAssesment').hide();", True)
                    End If

                Else
                    ' With no diagnosis rows, assessment notes are ignored and the table is hidden
                    ' while its placeholder is left in the markup.
                    RunScript("$('#TblAssesment').hide();", True)
                End If


                ' Isolation, vital sign, diet, activity and plan are always replaced with a
                ' labelled span. The span is empty when data is missing, and none of these five
                ' ever hides a table.
                If DtMedTreatMd.Select("EDN_SLNO=" + intASC_Iso.ToString + "", "").Length > 0 Then
                    For Each drow As DataRow In DtMedTreatMd.Select("EDN_SLNO=" + intASC_Iso.ToString + "", "")
                        If Not IsDBNull(drow("ICC_DATA")) Then
                            HtmlCode = HtmlCode.Replace("[ISOLATION]", "<span style='display:inline-block;width:9%'> Isolation</span>: <span>" & HttpUtility.HtmlEncode(Convert.ToString(drow("ICC_DATA"))) & "</span>")
                        Else
                            HtmlCode = HtmlCode.Replace("[ISOLATION]", "<span style='display:inline-block;width:9%'> Isolation</span>: <span></span>")
                        End If
                    Next
                Else
                    HtmlCode = HtmlCode.Replace("[ISOLATION]", "<span style='display:inline-block;width:9%'> Isolation</span>: <span></span>")
                End If


                ' Vital sign text comes from the summary rows, separate from the measured vitals
                ' filled above.
                If DtMedTreatMd.Select("EDN_SLNO=" + intASC_VSign.ToString + "", "").Length > 0 Then
                    For Each drow As DataRow In DtMedTreatMd.Select("EDN_SLNO=" + intASC_VSign.ToString + "", "")
                        If Not IsDBNull(drow("ICC_DATA")) Then
                            HtmlCode = HtmlCode.Replace("[VITALSIGNS]", "<span style='display:inline-block;width:9%'> Vital Sign</span>: <span>" & HttpUtility.HtmlEncode(Convert.ToString(drow("ICC_DATA"))) & "</span>")
                        Else
                            HtmlCode = HtmlCode.Replace("[VITALSIGNS]", "<span style='display:inline-block;width:9%'> Vital Sign</span>: <span></span>")
                        End If
                    Next
                Else
                    HtmlCode = HtmlCode.Replace("[VITALSIGNS]", "<span style='display:inline-block;width:9%'> Vital Sign</span>: <span></span>")
                End If

                ' Diet uses the same labelled-span fill as isolation.
                If DtMedTreatMd.Select("EDN_SLNO=" + intASC_Diet.ToString + "", "").Length > 0 Then
                    For Each drow As DataRow In DtMedTreatMd.Select("EDN_SLNO=" + intASC_Diet.ToString + "", "")
                        If Not IsDBNull(drow("ICC_DATA")) Then
                            HtmlCode = HtmlCode.Replace("[DIET]", "<span style='display:inline-block;width:9%'> Diet</span>: <span>" & HttpUtility.HtmlEncode(Convert.ToString(drow("ICC_DATA"))) & "</span>")
                        Else
                            HtmlCode = HtmlCode.Replace("[DIET]", "<span style='display:inline-block;width:9%'> Diet</span>: <span></span>")
                        End If
                    Next
                Else
                    HtmlCode = HtmlCode.Replace("[DIET]", "<span style='display:inline-block;width:9%'> Diet</span>: <span></span>")
                End If

                ' Activity uses the same labelled-span fill as isolation.
                If DtMedTreatMd.Select("EDN_SLNO=" + intASC_Activity.ToString + "", "").Length > 0 Then
                    For Each drow As DataRow In DtMedTreatMd.Select("EDN_SLNO=" + intASC_Activity.ToString + "", "")
                        If Not IsDBNull(drow("ICC_DATA")) Then
                            HtmlCode = HtmlCode.Replace("[ACTIVITY]", "<span style='display:inline-block;width:9%'> Activity</span>: <span>" & HttpUtility.HtmlEncode(Convert.ToString(drow("ICC_DATA"))) & "</span>")
                        Else
                            HtmlCode = HtmlCode.Replace("[ACTIVITY]", "<span style='display:inline-block;width:9%'> Activity</span>: <span></span>")
                        End If
                    Next
                Else
                    HtmlCode = HtmlCode.Replace("[ACTIVITY]", "<span style='display:inline-block;width:9%'> Activity</span>: <span></span>")
                End If

                ' Plan uses the same labelled-span fill as isolation.
                If DtMedTreatMd.Select("EDN_SLNO=" + intASC_Plan.ToString + "", "").Length > 0 Then
                    For Each drow As DataRow In DtMedTreatMd.Select("EDN_SLNO=" + intASC_Plan.ToString + "", "")
                        If Not IsDBNull(drow("ICC_DATA")) Then
                            HtmlCode = HtmlCode.Replace("[PLAN]", "<span style='display:inline-block;width:9%'> Plan</span>: <span>" & HttpUtility.HtmlEncode(Convert.ToString(drow("ICC_DATA"))) & "</span>")
                        Else
                            HtmlCode = HtmlCode.Replace("[PLAN]", "<span style='display:inline-block;width:9%'> Plan</span>: <span></span>")
                        End If
                    Next
                Else
                    HtmlCode = HtmlCode.Replace("[PLAN]", "<span style='display:inline-block;width:9%'> Plan</span>: <span></span>")
                End If


                ' The cost uses default Double-to-string conversion in the current culture, so
                ' 1500 becomes "Rs. 1500/-". A missing Cost setting shows "Rs. 0/-".
                HtmlCode = HtmlCode.Replace("[APROXCOST]", "Rs. " & dblApproxCost & "/-")

                ' The entering doctor comes from the first summary row. The signature image URL
                ' carries DO_CODE, URL-encoded for the query string and then attribute-encoded for
                ' the SRC attribute.
                If Not IsDBNull(DtMedTreatMd.Rows(0)("Doc_name")) Then
                    HtmlCode = HtmlCode.Replace("[ENTDOCNAME]", "Dr. " & HttpUtility.HtmlEncode(Convert.ToString(DtMedTreatMd.Rows(0)("Doc_name"))) & "<div style='margin-left: 28px;margin-bottom: 20px;'>" + "<img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & HttpUtility.HtmlAttributeEncode(HttpUtility.UrlEncode(Convert.ToString(DtMedTreatMd.Rows(0)("DO_CODE")))) & "'></div>")
                Else
                    HtmlCode = HtmlCode.Replace("[ENTDOCNAME]", "")
                End If

                ' The entry time is formatted on a 12-hour clock with the invariant culture, so
                ' 14:05:09 prints as "02:05:09 PM". A null date leaves the placeholder in the
                ' markup.
                If Not IsDBNull(DtMedTreatMd.Rows(0)("ICD_ENTDATE")) Then
                    HtmlCode = HtmlCode.Replace("[ENTDATETIME]", CDate(DtMedTreatMd.Rows(0)("ICD_ENTDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))
                End If

                ' The admitting doctor and signature come from the inpatient record's DoctorName
                ' and docode, not from the summary.
                If Not IsDBNull(dtInpatientInfo.Rows(0)("DoctorName")) Then
                    HtmlCode = HtmlCode.Replace("[DOCNAME]", "Dr. " & HttpUtility.HtmlEncode(Convert.ToString(dtInpatientInfo.Rows(0)("DoctorName"))) & "<div style='margin-left: 28px;margin-bottom: 20px;'>" + "<img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & HttpUtility.HtmlAttributeEncode(HttpUtility.UrlEncode(Convert.ToString(dtInpatientInfo.Rows(0)("docode")))) & "'></div>")
                Else
                    HtmlCode = HtmlCode.Replace("[DOCNAME]", "")
                End If


                ' [DATETIME] gets the same entry date as [ENTDATETIME].
                If Not IsDBNull(DtMedTreatMd.Rows(0)("ICD_ENTDATE")) Then
                    HtmlCode = HtmlCode.Replace("[DATETIME]", CDate(DtMedTreatMd.Rows(0)("ICD_ENTDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))
                End If

            Else
                ' Hides the whole admission section. The placeholders outside it were already
                ' filled above.
                RunScript("$('#DivAdmission').hide();", True)
            End If

            ' This line runs only when every step above succeeded. An exception skips it, so the
            ' div keeps its previous content.
            PatientRecordDiv.InnerHtml = HtmlCode

        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL, which includes the IP_NO and PT_NO values.
            objGenFunctions.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


End Class
