Option Strict Off
Imports System.Web
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Drawing.Printing
Imports System.Web.UI
Imports System.IO
Imports System.Reflection
Imports System.Text
Partial Public Class PR_CallFroms
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds an HTML table with one row per admission of the patient, numbered from 1. It returns
    ''' an empty string when there are no admissions, and Nothing after logging when any step
    ''' throws, so callers must tell these two results apart.
    ''' </summary>
    Private Function AdmissionEntries(ByVal PatNo As String) As String
        Try
            Dim ipDetails As New InPatientBLL
            Dim dtAdmissions As New DataTable
            Dim sb As New Text.StringBuilder
            Dim slNo As Integer = 0
            dtAdmissions = ipDetails.GetPatientAdmissonsListForPrint(PatNo, "")

            sb.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
            sb.AppendLine("  <tr class='tr_head'>")
            sb.AppendLine("  <td><b>Sl#</b></td>")
            sb.AppendLine("  <td><b>Department</b></td>")
            sb.AppendLine("  <td><b>Consultant</b></td>")
            sb.AppendLine("  <td><b>IP No.</b></td>")
            sb.AppendLine("  <td><b>Date of Admission</b></td>")
            sb.AppendLine("  <td><b>Date of Discharge</b></td>")
            sb.AppendLine("   </tr>")

            ' With no rows, the partly built header is discarded and "" is returned instead of an
            ' empty table.
            If (dtAdmissions.Rows.Count > 0) Then
                For Each drAdmission As DataRow In dtAdmissions.Rows
                    slNo = slNo + 1
                    sb.AppendLine("<tr class='tr_fst_color'>")

                    ' The admission date is converted with CDate, so a null or non-date value
                    ' throws and the method returns Nothing.
                    Dim dt As DateTime = CDate(drAdmission("AdmissionDate"))
                    sb.AppendLine("<td >" & slNo & "</td>")
                    ' ProperCase capitalises each word, so "GENERAL MEDICINE" becomes "General
                    ' Medicine".
                    sb.AppendLine("<td>" & StrConv(drAdmission("DEPARTMENTName"), VbStrConv.ProperCase) & "</td>")
                    sb.AppendLine("<td>" & StrConv(drAdmission("DoctorName"), VbStrConv.ProperCase) & "</td>")
                    sb.AppendLine("<td>" & drAdmission("IP_NO") & "</td>")
                    ' The invariant culture keeps the AM/PM marker in English. The 12-hour format
                    ' turns 14:05:09 into "02:05:09 PM".
                    sb.AppendLine("<td>" & dt.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                    ' A missing discharge date still writes an empty cell, so every row keeps six
                    ' columns.
                    If Not IsDBNull(drAdmission("DischargeDate")) Then
                        dt = CDate(drAdmission("DischargeDate"))
                        sb.AppendLine("<td>" & dt.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                    Else
                        sb.AppendLine("<td></td>")
                    End If
                    sb.AppendLine("</tr>")
                Next
            Else
                Return ""
            End If
            sb.AppendLine("</table>")
            Return sb.ToString()
        Catch ex As Exception
            Dim GenFun As New GenFunction
            GenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Nothing, not "", marks a failure here.
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Fills the admission record template for the PT_NO and ip_no request values and assigns the
    ''' result to PatientRecordDiv. The steps run in order: the template is read, hospital details
    ''' are added, the admission row is looked up, then the detail, diagnosis, discharge status and
    ''' cause-of-death placeholders are filled. If an exception occurs, or either lookup returns no
    ''' rows, the div is left unassigned.
    ''' </summary>
    Private Sub LoadAdmissionDetails()
        Try
            Dim PatientBll As New PatientBLL
            Dim PatientAdmissionDt As New DataTable
            Dim strHTML As String = ""
            Dim ipDetails As New InPatientBLL
            Dim DischargeBll As New IPDischargeBLL
            Dim DiagDt As New DataTable
            Dim ProvDiag As New StringBuilder
            Dim FinDiag As New StringBuilder
            Dim CauseOfDeath As New StringBuilder
            Dim GenFun As New GenFunction

            ' The template is read from the Html folder under the application root.
            Dim filepath As String = Server.MapPath("~") & "\Html\"
            Dim file As New FileInfo(filepath + "AddmissionAndDichargeRecord.html")
            Dim ReadHtml As StreamReader = file.OpenText()
            ' The template text is HTML-decoded once, before any values are inserted, so inserted
            ' values are never decoded.
            strHTML = Server.HtmlDecode(ReadHtml.ReadToEnd())
            ReadHtml.Close()
            GenFun.HospitalInformation(strHTML, "")

            ' Only the first admission row is used, and its IP_NO drives every later lookup.
            PatientAdmissionDt = ipDetails.GetPatientAdmissonsListForPrint(Request("PT_NO"), Request("ip_no"))
            If PatientAdmissionDt.Rows.Count > 0 Then

                Dim dtAdmitDetail As New DataTable
                dtAdmitDetail = ipDetails.GetPatientDataForAdmissionPrint(PatientAdmissionDt.Rows(0)("IP_NO").ToString)
                ' With no detail row, nothing is written to the page.
                If dtAdmitDetail.Rows.Count > 0 Then
                    strHTML = strHTML.Replace("[PatientID]", Server.HtmlEncode(Request("Pt_No")))
                    strHTML = strHTML.Replace("[PatientName]", Server.HtmlEncode(StrConv(dtAdmitDetail.Rows(0)("PatientName").ToString, VbStrConv.ProperCase)))
                    strHTML = strHTML.Replace("[Gender]", dtAdmitDetail.Rows(0)("PTC_SEX").ToString)
                    ' A null birth date blanks [DobAge]. Otherwise the field shows the date in
                    ' dd/MM/yyyy form, then " , ", then the PtAge text.
                    If IsDBNull(dtAdmitDetail.Rows(0)("PTD_DOB")) Then
                        strHTML = strHTML.Replace("[DobAge]", "")
                    Else
                        strHTML = strHTML.Replace("[DobAge]", CDate(dtAdmitDetail.Rows(0)("PTD_DOB")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " , " & dtAdmitDetail.Rows(0)("PtAge"))
                    End If
                    strHTML = strHTML.Replace("[Religion]", StrConv(dtAdmitDetail.Rows(0)("RELIGION").ToString, VbStrConv.ProperCase))
                    strHTML = strHTML.Replace("[Occupation]", StrConv(dtAdmitDetail.Rows(0)("OCCUPATION").ToString, VbStrConv.ProperCase))
                    strHTML = strHTML.Replace("[RefDoctor]", StrConv(dtAdmitDetail.Rows(0)("IPRefDoctor").ToString, VbStrConv.ProperCase))
                    strHTML = strHTML.Replace("[Designation]", StrConv(dtAdmitDetail.Rows(0)("OCCUPATION").ToString, VbStrConv.ProperCase))
                    strHTML = strHTML.Replace("[MaritialStatus]", StrConv(dtAdmitDetail.Rows(0)("MARRITALSTATUS").ToString, VbStrConv.ProperCase))
                    Dim dtRegion As New DataTable
                    ' Single quotes in the request value are doubled before it is quoted into the
                    ' filter, so a'b becomes 'a''b'. Rows(0) is read without a count check, so if
                    ' no patient row is found the read throws and the Catch block runs.
                    dtRegion = PatientBll.GetPatientList("PT_NO='" & Request("Pt_No").ToString().Replace("'", "''") & "'")
                    ' IIf evaluates both branches, but both are safe here; a null region becomes
                    ' an empty string.
                    strHTML = strHTML.Replace("[Region]", StrConv(IIf(IsDBNull(dtRegion.Rows(0)("REGION")), "", dtRegion.Rows(0)("REGION")), VbStrConv.ProperCase))
                    strHTML = strHTML.Replace("[Relation]", StrConv(dtAdmitDetail.Rows(0)("REC_DESC").ToString, VbStrConv.ProperCase))
                    strHTML = strHTML.Replace("[RelationName]", StrConv(dtAdmitDetail.Rows(0)("PTC_RELATION").ToString, VbStrConv.ProperCase))
                    strHTML = strHTML.Replace("[PatientType]", StrConv(dtAdmitDetail.Rows(0)("PTC_DESC").ToString, VbStrConv.ProperCase))

                    ' A non-null address line is proper-cased and HTML-encoded. For a null line,
                    ' DBNull.ToString gives "", which clears the placeholder.
                    If Not IsDBNull(dtAdmitDetail.Rows(0)("PTC_LOADD1")) Then
                        strHTML = strHTML.Replace("[Address1]", Server.HtmlEncode(StrConv(dtAdmitDetail.Rows(0)("PTC_LOADD1").ToString, VbStrConv.ProperCase)))
                    Else
                        strHTML = strHTML.Replace("[Address1]", dtAdmitDetail.Rows(0)("PTC_LOADD1").ToString)
                    End If
                    If Not IsDBNull(dtAdmitDetail.Rows(0)("PTC_LOADD2")) Then
                        strHTML = strHTML.Replace("[Address2]", Server.HtmlEncode(StrConv(dtAdmitDetail.Rows(0)("PTC_LOADD2").ToString, VbStrConv.ProperCase)))
                    Else
                        strHTML = strHTML.Replace("[Address2]", dtAdmitDetail.Rows(0)("PTC_LOADD2").ToString)
                    End If
                    If Not IsDBNull(dtAdmitDetail.Rows(0)("PTC_LOADD3")) Then
                        strHTML = strHTML.Replace("[Address3]", Server.HtmlEncode(StrConv(dtAdmitDetail.Rows(0)("PTC_LOADD3").ToString, VbStrConv.ProperCase)))
                    Else
                        strHTML = strHTML.Replace("[Address3]", dtAdmitDetail.Rows(0)("PTC_LOADD3").ToString)
                    End If
                    If Not IsDBNull(dtAdmitDetail.Rows(0)("PTC_LOADD4")) Then
                        strHTML = strHTML.Replace("[Address4]", Server.HtmlEncode(StrConv(dtAdmitDetail.Rows(0)("PTC_LOADD4").ToString, VbStrConv.ProperCase)))
                    Else
                        strHTML = strHTML.Replace("[Address4]", dtAdmitDetail.Rows(0)("PTC_LOADD4").ToString)
                    End If
                    strHTML = strHTML.Replace("[PinCode]", dtAdmitDetail.Rows(0)("PTC_LOPIN").ToString)

                    strHTML = strHTML.Replace("[BedNo]", dtAdmitDetail.Rows(0)("BedNo").ToString)

                    ' The one doctor name fills six placeholders. A null name clears all six.
                    If Not IsDBNull(dtAdmitDetail.Rows(0)("DoctorName")) Then
                        strHTML = strHTML.Replace("[DoctorName]", StrConv(dtAdmitDetail.Rows(0)("DoctorName").ToString, VbStrConv.ProperCase))
                        strHTML = strHTML.Replace("[ConsultantName]", StrConv(dtAdmitDetail.Rows(0)("DoctorName").ToString, VbStrConv.ProperCase))
                        strHTML = strHTML.Replace("[AdmitDocName]", StrConv(dtAdmitDetail.Rows(0)("DoctorName").ToString, VbStrConv.ProperCase))
                        strHTML = strHTML.Replace("[AdmittedUnder]", StrConv(dtAdmitDetail.Rows(0)("DoctorName").ToString, VbStrConv.ProperCase))
                        strHTML = strHTML.Replace("[DocSign]", StrConv(dtAdmitDetail.Rows(0)("DoctorName").ToString, VbStrConv.ProperCase))
                        strHTML = strHTML.Replace("[AdmittingOfficer]", StrConv(dtAdmitDetail.Rows(0)("DoctorName").ToString, VbStrConv.ProperCase))
                    Else
                        strHTML = strHTML.Replace("[DoctorName]", dtAdmitDetail.Rows(0)("DoctorName").ToString)
                        strHTML = strHTML.Replace("[ConsultantName]", dtAdmitDetail.Rows(0)("DoctorName").ToString)
                        strHTML = strHTML.Replace("[AdmitDocName]", dtAdmitDetail.Rows(0)("DoctorName").ToString)
                        strHTML = strHTML.Replace("[AdmittedUnder]", dtAdmitDetail.Rows(0)("DoctorName").ToString)
                        strHTML = strHTML.Replace("[DocSign]", dtAdmitDetail.Rows(0)("DoctorName").ToString)
                        strHTML = strHTML.Replace("[AdmittingOfficer]", dtAdmitDetail.Rows(0)("DoctorName").ToString)
                    End If

                    If Not IsDBNull(dtAdmitDetail.Rows(0)("RoomType")) Then
                        strHTML = strHTML.Replace("[RoomType]", StrConv(dtAdmitDetail.Rows(0)("RoomType").ToString, VbStrConv.ProperCase))
                    Else
                        strHTML = strHTML.Replace("[RoomType]", dtAdmitDetail.Rows(0)("RoomType").ToString)
                    End If


                    ' [Date] carries both date and time through GenFunction.GetDateString.
                    ' [AdmissionDate], [AdmitDate] and [DocDate] below take the separate
                    ' AdmitDateOnly value.
                    If Not IsDBNull(dtAdmitDetail.Rows(0)("AdmitDate")) Then
                        strHTML = strHTML.Replace("[Date]", GenFun.GetDateString(CDate(dtAdmitDetail.Rows(0)("AdmitDate")), "dd/MM/yyyy hh:mm:ss tt"))
                    Else
                        strHTML = strHTML.Replace("[Date]", "")
                    End If

                    If Not IsDBNull(dtAdmitDetail.Rows(0)("Dep")) Then
                        strHTML = strHTML.Replace("[Department]", StrConv(dtAdmitDetail.Rows(0)("Dep").ToString, VbStrConv.ProperCase))
                        strHTML = strHTML.Replace("[ADepartment]", StrConv(dtAdmitDetail.Rows(0)("Dep").ToString, VbStrConv.ProperCase))
                    Else
                        strHTML = strHTML.Replace("[Department]", dtAdmitDetail.Rows(0)("Dep").ToString)
                        strHTML = strHTML.Replace("[ADepartment]", dtAdmitDetail.Rows(0)("Dep").ToString)
                    End If

                    If Not IsDBNull(dtAdmitDetail.Rows(0)("SPECIALTY")) Then
                        strHTML = strHTML.Replace("[AUnit]", StrConv(dtAdmitDetail.Rows(0)("SPECIALTY").ToString, VbStrConv.ProperCase))
                        strHTML = strHTML.Replace("[Speciality]", StrConv(dtAdmitDetail.Rows(0)("SPECIALTY").ToString, VbStrConv.ProperCase))
                    Else
                        strHTML = strHTML.Replace("[AUnit]", dtAdmitDetail.Rows(0)("SPECIALTY").ToString)
                        strHTML = strHTML.Replace("[Speciality]", dtAdmitDetail.Rows(0)("SPECIALTY").ToString)
                    End If


                    If Not IsDBNull(dtAdmitDetail.Rows(0)("AdmitDateOnly")) Then
                        ' AdmitDateOnly is inserted without ToString, relying on the implicit
                        ' conversion that Option Strict Off allows.
                        strHTML = strHTML.Replace("[AdmissionDate]", dtAdmitDetail.Rows(0)("AdmitDateOnly"))
                        strHTML = strHTML.Replace("[AdmitDate]", dtAdmitDetail.Rows(0)("AdmitDateOnly"))
                        strHTML = strHTML.Replace("[DocDate]", dtAdmitDetail.Rows(0)("AdmitDateOnly"))
                    Else
                        strHTML = strHTML.Replace("[AdmissionDate]", "")
                        strHTML = strHTML.Replace("[AdmitDate]", "")
                        strHTML = strHTML.Replace("[DocDate]", "")
                    End If
                    strHTML = strHTML.Replace("[AdmissionTime]", dtAdmitDetail.Rows(0)("AdmitTimeOnly").ToString)
                    ' [IPNo] comes from the admission list row, not from the detail row.
                    strHTML = strHTML.Replace("[IPNo]", PatientAdmissionDt.Rows(0)("IP_NO").ToString)

                    strHTML = strHTML.Replace("[PhoneNo]", dtAdmitDetail.Rows(0)("PTC_LOPHONE").ToString)


                    ' Discharge-only placeholders are blanked so the raw tokens do not show on an
                    ' admission print.
                    strHTML = strHTML.Replace("[UnitHeadSign]", "")
                    strHTML = strHTML.Replace("[UnitDate]", "")
                    strHTML = strHTML.Replace("[DisDate]", "")
                    strHTML = strHTML.Replace("[DisTime]", "")
                    strHTML = strHTML.Replace("[DisConsultentName]", "")
                    strHTML = strHTML.Replace("[SplInstructions]", "")
                    strHTML = strHTML.Replace("[DisDoctor]", "")

                    'Getting patient diagnosis details
                    DiagDt = DischargeBll.LoadDischargeDiagnosis(Request("PT_NO"), 0, PatientAdmissionDt.Rows(0)("IP_NO").ToString)
                    ' Diagnoses are requested with 0 as the second argument and with the first
                    ' admission's IP_NO.
                    If DiagDt.Rows.Count > 0 Then

                        For Each drDiagDt As DataRow In DiagDt.Rows
                            ' A row with odn_report equal to 1 becomes a provisional diagnosis and
                            ' is marked with a leading "? ". Any other value counts as final. Each
                            ' entry is bold and reads as ICD code, " - ", then the description.
                            If drDiagDt("odn_report") = 1 Then
                                ProvDiag.AppendLine("<b>? ")
                                ProvDiag.AppendLine(drDiagDt("ICD_CODE") & " - " & drDiagDt("ICC_DESC") & "</b>")
                            Else
                                FinDiag.AppendLine("<b>")
                                FinDiag.AppendLine(drDiagDt("ICD_CODE") & " - " & drDiagDt("ICC_DESC") & "</b>")
                            End If
                        Next
                    End If
                    ' Both branches remove the placeholder, so [ProvisionalDiagnosis] never
                    ' survives into the page.
                    If ProvDiag.ToString <> "" Then
                        strHTML = strHTML.Replace("[ProvisionalDiagnosis]", ProvDiag.ToString)
                    Else
                        strHTML = strHTML.Replace("[ProvisionalDiagnosis]", "")
                    End If
                    If FinDiag.ToString <> "" Then
                        strHTML = strHTML.Replace("[FinalDiagnosis]", FinDiag.ToString)
                    Else
                        strHTML = strHTML.Replace("[FinalDiagnosis]", "")
                    End If
                    'End

                    DiagDt = DischargeBll.LoadDischargeStatus(Request("PT_NO"), PatientAdmissionDt.Rows(0)("IP_NO").ToString)
                    ' Only the first discharge-status row is shown. With no rows the placeholder
                    ' is blanked.
                    If DiagDt.Rows.Count > 0 Then
                        strHTML = strHTML.Replace("[DischargeStat]", DiagDt.Rows(0)("disstatus").ToString)
                    Else
                        strHTML = strHTML.Replace("[DischargeStat]", "")
                    End If

                    'Getting Cause of death
                    DiagDt = DischargeBll.LoadCauseofDeath(Request("PT_NO"))
                    ' Cause of death is requested with the patient number only. Its code is read
                    ' from the IC_CODE column, not ICD_CODE.
                    If DiagDt.Rows.Count > 0 Then
                        For Each drDiagDt As DataRow In DiagDt.Rows
                            CauseOfDeath.AppendLine("<b>")
                            CauseOfDeath.AppendLine(drDiagDt("IC_CODE") & " - " & drDiagDt("ICC_DESC") & "</b>")
                        Next
                    End If
                    If CauseOfDeath.ToString <> "" Then
                        strHTML = strHTML.Replace("[CauseOfDeath]", CauseOfDeath.ToString)
                    Else
                        strHTML = strHTML.Replace("[CauseOfDeath]", "")
                    End If
                    'End
                    PatientRecordDiv.InnerHtml = strHTML
                End If
            End If

        Catch ex As Exception
            ' Errors are logged with the method name and the request URL, and PatientRecordDiv
            ' keeps whatever it held before.
            Dim GenFun As New GenFunction
            GenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' With addScriptTag set, the script is wrapped in a jQuery document-ready handler. The
    ''' registration key joins a second-resolution timestamp with the next Rnd value, so two calls
    ''' in the same second still get different keys. ScriptManager ignores a second block registered
    ''' under an existing key. The final True makes ScriptManager add the script tags.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)
        If addScriptTag Then Script = "$(document).ready(function() {   " & Script & "});"
        ScriptManager.RegisterClientScriptBlock(Page, Me.GetType, Date.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)
    End Sub
End Class
