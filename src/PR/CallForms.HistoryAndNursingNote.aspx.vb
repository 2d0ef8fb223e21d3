' Builds printable inpatient pages: one for the admission history, examination and treatment plan,
' and one for nursing progress notes. Each page reads an HTML template from the site's Html
' folder, swaps bracketed placeholders for HTML-encoded database values, and assigns the finished
' markup to PatientRecordDiv. Patient and admission identifiers come from the request (PT_NO,
' IP_NO, DoCode). Sections with no data are hidden by jQuery hide calls queued through RunScript,
' so they disappear in the browser rather than on the server. The loading and conversion methods
' catch exceptions and log them through GenFunction instead of failing the page.
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Net.Mail
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System
Imports System.Data
Imports System.Globalization
Imports System.Reflection

Partial Public Class PR_CallFroms
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Turns an image at a URL into a PNG data URI. Any failure, including download errors that
    ''' GetImageFromUrl lets propagate, is logged, and the result is an empty string rather than an
    ''' exception. The MIME type is always image/png whatever bytes come back.
    ''' </summary>
    Private Function GetImageDataAsBase64(ByVal sFile As String) As String
        Dim sImgSrc As String = ""

        Try
            sImgSrc = "data:image/png;base64, " & Convert.ToBase64String(GetImageFromUrl(sFile))

        Catch ex As Exception
            Dim objGenFx = New GenFunction()
            objGenFx.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

        Return sImgSrc
    End Function

    ''' <summary>
    ''' Downloads the whole response body synchronously. It has no error handling of its own, so
    ''' network and HTTP errors reach the caller. The Using block disposes the WebClient even when
    ''' DownloadData throws.
    ''' </summary>
    Private Function GetImageFromUrl(ByVal Url As String) As Byte()
        Using w As New WebClient()
            Return w.DownloadData(Url)
        End Using
    End Function

    ''' <summary>
    ''' Fills the admission history and exam template from the first row of the treatment summary
    ''' and the first admission row. If either lookup throws, or there are no admission rows, the
    ''' catch logs the error and PatientRecordDiv is left unchanged.
    ''' </summary>
    Private Sub LoadAdminHistPhycExamTreatment()
        Dim objGenFx = New GenFunction()
        Try

            Dim objInPatientBL As New InPatientBLL()
            Dim dtAdmissions As New DataTable
            Dim dt As New DataTable
            Dim htmlData As String = ""
            Dim objHospitalSettingsDto As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto()
            ' Only DefaultUnitOfTemp is read from these settings, to choose the temperature column
            ' heading further down.
            objHospitalSettingsDto = New Cylaza.Mediware.CAS.Domain.SettingsBLL().GetHospitalSettings()
            Dim filePath As String = Server.MapPath("~") & "\Html\"
            Dim myFile As New FileInfo(filePath & "HistoryExamnAndTreatPlan.html")
            Dim myText As StreamReader = myFile.OpenText()
            ' The template is decoded before substitution, so any encoded markup in the file
            ' becomes live HTML. Values inserted afterwards are encoded one by one, so they render
            ' as text.
            htmlData = Server.HtmlDecode(myText.ReadToEnd)
            myText.Close()
            Dim sIPInfo As String = ""
            objGenFx.HospitalInformation(htmlData, "")

            sIPInfo = GenerateIpPatientInfo("")
            htmlData = htmlData.Replace("[tableIPPatientInfo]", sIPInfo)

            ' If IP_NO is missing from the query string, ToString throws. An empty result throws
            ' at Rows(0) on the next line. Both go to the catch, and no output is produced.
            dtAdmissions = objInPatientBL.GetInPatientInfo(Request.QueryString("IP_NO").ToString)

            ' Both lookups use the admit date of the first admission row. When the IP-specific
            ' lookup returns no rows, a second lookup passes an empty IP argument with the same
            ' patient and date.
            dt = objInPatientBL.GetPatient_AdmissionTreatmentSummary(Request("PT_NO"), dtAdmissions.Rows(0)("AdmitDate"), Request("IP_NO"))
            If dt.Rows.Count = 0 Then
                dt = objInPatientBL.GetPatient_AdmissionTreatmentSummary(Request("PT_NO"), dtAdmissions.Rows(0)("AdmitDate"), "")
            End If

            ' Only the first summary row is used. With no rows, the whole admission block is
            ' hidden, and its placeholders stay in the markup unreplaced.
            If dt.Rows.Count > 0 Then

                ' Each nullable column follows the same pattern: encoded text when present, an
                ' empty string when null. The narrative sections (complaint, history, general
                ' exam, diagnosis) also hide their own table when null.
                If IsDBNull(dt.Rows(0)("BDC_NO")) = False Then
                    htmlData = htmlData.Replace("[BED]", Server.HtmlEncode(Convert.ToString(dt.Rows(0)("BDC_NO"))))
                Else
                    htmlData = htmlData.Replace("[BED]", "")
                End If
                Dim PresentComplaint As String = ""
                If IsDBNull(dt.Rows(0)("Complaints")) = False Then
                    PresentComplaint = dt.Rows(0)("Complaints")

                    htmlData = htmlData.Replace("[PresentComplaint]", Server.HtmlEncode(PresentComplaint))
                Else
                    htmlData = htmlData.Replace("[PresentComplaint]", "")
                    RunScript("$('#TblPresent').hide();", True)
                End If
                If IsDBNull(dt.Rows(0)("History")) = False Then
                    htmlData = htmlData.Replace("[History]", Server.HtmlEncode(Convert.ToString(dt.Rows(0)("History"))))
                Else
                    htmlData = htmlData.Replace("[History]", "")
                    RunScript("$('#TblHistory').hide();", True)
                End If
                If IsDBNull(dt.Rows(0)("AHN_RESPIRATION")) = False Then
                    htmlData = htmlData.Replace("[RR]", Server.HtmlEncode(Convert.ToString(dt.Rows(0)("AHN_RESPIRATION"))))
                Else
                    htmlData = htmlData.Replace("[RR]", "")
                End If
                If IsDBNull(dt.Rows(0)("AHN_PULSE")) = False Then
                    htmlData = htmlData.Replace("[PULSE]", Server.HtmlEncode(Convert.ToString(dt.Rows(0)("AHN_PULSE"))))
                Else
                    htmlData = htmlData.Replace("[PULSE]", "")
                End If
                ' BP joins systolic and diastolic with a slash, for example 120 and 80 give
                ' "120/80". Only a systolic value gives "120", only a diastolic value gives "/80",
                ' and two nulls give "".
                Dim BP As String = ""
                If IsDBNull(dt.Rows(0)("AHN_SBP")) = False Then
                    BP = dt.Rows(0)("AHN_SBP")

                End If
                If IsDBNull(dt.Rows(0)("AHN_DBP")) = False Then
                    BP = BP & "/" & dt.Rows(0)("AHN_DBP")
                End If
                htmlData = htmlData.Replace("[BP]", Server.HtmlEncode(BP))
                ' Any setting other than exactly "C" falls through to Fahrenheit. The heading is
                ' inserted as raw markup so the superscript renders.
                If objHospitalSettingsDto.DefaultUnitOfTemp = "C" Then
                    htmlData = htmlData.Replace("[TEMP]", "TEMP(<sup>o</sup>C)")
                Else
                    htmlData = htmlData.Replace("[TEMP]", "TEMP(<sup>o</sup>F)")
                End If
                If IsDBNull(dt.Rows(0)("AHN_TEMPRATURE")) = False Then

                    htmlData = htmlData.Replace("[TMP]", Server.HtmlEncode(Convert.ToString(dt.Rows(0)("AHN_TEMPRATURE"))))
                Else
                    htmlData = htmlData.Replace("[TMP]", "")
                End If
                If IsDBNull(dt.Rows(0)("AHN_WEIGHT")) = False Then

                    htmlData = htmlData.Replace("[WT]", Server.HtmlEncode(Convert.ToString(dt.Rows(0)("AHN_WEIGHT"))))
                Else
                    htmlData = htmlData.Replace("[WT]", "")
                End If

                ' The vitals table is hidden only when every numeric vital reads as zero (Val
                ' turns a null's empty text into 0) and BP is exactly "0/0". If either pressure is
                ' null, BP is not "0/0", so the table stays visible even when every other vital is
                ' empty.
                If Val(dt.Rows(0)("AHN_RESPIRATION").ToString) = 0 And Val(dt.Rows(0)("AHN_PULSE").ToString) = 0 And BP = "0/0" And Val(dt.Rows(0)("AHN_TEMPRATURE").ToString) = 0 And Val(dt.Rows(0)("AHN_WEIGHT").ToString) = 0 Then
                    RunScript("$('#TblVitals').hide();", True)
                End If

                If IsDBNull(dt.Rows(0)("GeneralExam")) = False Then
                    htmlData = htmlData.Replace("[GENEXAM]", Server.HtmlEncode(Convert.ToString(dt.Rows(0)("GeneralExam"))))
                Else
                    htmlData = htmlData.Replace("[GENEXAM]", "")
                    RunScript("$('#TblGenExam').hide();", True)
                End If
                If IsDBNull(dt.Rows(0)("Diagnosis")) = False Then
                    htmlData = htmlData.Replace("[ASSESMENTDIAGNOSIS]", Server.HtmlEncode(Convert.ToString(dt.Rows(0)("Diagnosis"))))
                Else
                    htmlData = htmlData.Replace("[ASSESMENTDIAGNOSIS]", "")
                    RunScript("$('#TblAssesment').hide();", True)
                End If
                ' The five care-plan fields always emit their labelled span, even when null, so
                ' the label shows with an empty value. The check below hides both admission tables
                ' only when all five are null.
                If IsDBNull(dt.Rows(0)("AHC_ISOLATION")) = False Then
                    htmlData = htmlData.Replace("[ISOLATION]", "<span style='display:inline-block;width:9%'> Isolation</span>: <span>" & Server.HtmlEncode(Convert.ToString(dt.Rows(0)("AHC_ISOLATION"))) & "</span>")
                Else
                    htmlData = htmlData.Replace("[ISOLATION]", "<span style='display:inline-block;width:9%'> Isolation</span>: <span></span>")
                End If
                If IsDBNull(dt.Rows(0)("AHC_VITALSIGN")) = False Then
                    htmlData = htmlData.Replace("[VITALSIGNS]", "<span style='display:inline-block;width:9%'> Vital Sign</span>: <span>" & Server.HtmlEncode(Convert.ToString(dt.Rows(0)("AHC_VITALSIGN"))) & "</span>")
                Else
                    htmlData = htmlData.Replace("[VITALSIGNS]", "<span style='display:inline-block;width:9%'> Vital Sign</span>: <span></span>")
                End If
                If IsDBNull(dt.Rows(0)("AHC_DIET")) = False Then
                    htmlData = htmlData.Replace("[DIET]", "<span style='display:inline-block;width:9%'> Diet</span>: <span>" & Server.HtmlEncode(Convert.ToString(dt.Rows(0)("AHC_DIET"))) & "</span>")
                Else
                    htmlData = htmlData.Replace("[DIET]", "<span style='display:inline-block;width:9%'> Diet</span>: <span></span>")
                End If
                If IsDBNull(dt.Rows(0)("AHC_ACTIVITY")) = False Then
                    htmlData = htmlData.Replace("[ACTIVITY]", "<span style='display:inline-block;width:9%'> Activity</span>: <span>" & Server.HtmlEncode(Convert.ToString(dt.Rows(0)("AHC_ACTIVITY"))) & "</span>")
                Else
                    htmlData = htmlData.Replace("[ACTIVITY]", "<span style='display:inline-block;width:9%'> Activity</span>: <span></span>")
                End If
                If IsDBNull(dt.Rows(0)("AHC_PLAN")) = False Then
                    htmlData = htmlData.Replace("[PLAN]", "<span style='display:inline-block;width:9%'> Plan</span>: <span>" & Server.HtmlEncode(Convert.ToString(dt.Rows(0)("AHC_PLAN"))) & "</span>")
                Else
                    htmlData = htmlData.Replace("[PLAN]", "<span style='display:inline-block;width:9%'> Plan</span>: <span></span>")
                End If

                If IsDBNull(dt.Rows(0)("AHC_ISOLATION")) And IsDBNull(dt.Rows(0)("AHC_VITALSIGN")) And IsDBNull(dt.Rows(0)("AHC_DIET")) And IsDBNull(dt.Rows(0)("AHC_ACTIVITY")) And IsDBNull(dt.Rows(0)("AHC_PLAN")) Then
                    RunScript("$('#TblAdmissionSub').hide();", True)
                    RunScript("$('#TblAdmission').hide();", True)
                End If
                ' The amount is wrapped as "Rs.<amount>/-", so 5000 becomes "Rs.5000/-". A null
                ' cost leaves just "Rs.".
                If IsDBNull(dt.Rows(0)("AHN_COST")) = False Then
                    htmlData = htmlData.Replace("[APROXCOST]", "Rs." & Server.HtmlEncode(Convert.ToString(dt.Rows(0)("AHN_COST"))) & "/-")
                Else
                    htmlData = htmlData.Replace("[APROXCOST]", "Rs.")
                End If

                If IsDBNull(dt.Rows(0)("Doc_name")) = False Then
                    ' The entering doctor's name is followed by a signature image served by
                    ' AjaxRequest.aspx for that doctor code. The code is URL-encoded for the query
                    ' string, then HTML-encoded for the attribute.
                    htmlData = htmlData.Replace("[ENTDOCNAME]", "Dr. " & Server.HtmlEncode(Convert.ToString(dt.Rows(0)("Doc_name"))) & "<div style='margin-left: 28px;margin-bottom: 20px;'><img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & Server.HtmlEncode(Server.UrlEncode(Convert.ToString(dt.Rows(0)("DO_CODE")))) & "'></div>")
                Else
                    htmlData = htmlData.Replace("[ENTDOCNAME]", "")
                End If

                ' The entry date is formatted day/month/year with a 12-hour clock and AM/PM under
                ' the invariant culture. When it is null, [ENTDATETIME] is not replaced and the
                ' placeholder text stays in the output; [DATETIME] below behaves the same way.
                If IsDBNull(dt.Rows(0)("AHD_ENTRYDATE")) = False Then

                    htmlData = htmlData.Replace("[ENTDATETIME]", CDate(dt.Rows(0)("AHD_ENTRYDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))
                End If

                ' The admitting doctor and signature code come from the admission row, not the
                ' summary row, so this can name a different doctor than [ENTDOCNAME].
                If IsDBNull(dtAdmissions.Rows(0)("DoctorName")) = False Then
                    htmlData = htmlData.Replace("[DOCNAME]", "Dr. " & Server.HtmlEncode(Convert.ToString(dtAdmissions.Rows(0)("DoctorName"))) & "<div style='margin-left: 28px;margin-bottom: 20px;'><img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & Server.HtmlEncode(Server.UrlEncode(Convert.ToString(dtAdmissions.Rows(0)("DoCode")))) & "'></div>")
                Else
                    htmlData = htmlData.Replace("[DOCNAME]", "")
                End If

                If IsDBNull(dt.Rows(0)("AHD_ENTRYDATE")) = False Then
                    htmlData = htmlData.Replace("[DATETIME]", CDate(dt.Rows(0)("AHD_ENTRYDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture))
                End If
            Else

                RunScript("$('#DivAdmission').hide();", True)

            End If
            ' This is reached only when nothing above threw, so a failure leaves the div with
            ' whatever it held before.
            PatientRecordDiv.InnerHtml = htmlData

        Catch ex As Exception
            objGenFx.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the nurses' progress-notes template with the patient info block and a table of notes
    ''' for the IP number in the request.
    ''' </summary>
    Private Sub LoadNursingNote()
        Try

            Dim dtAdmissions As New DataTable
            Dim htmlData As String = ""
            Dim sIPInfo As String = ""
            Dim objInPatient As New InPatientBLL()

            Dim dtDoctor As New DataTable
            Dim objDoctors As New DoctorBLL()
            Dim objGenFx = New GenFunction()

            Dim filePath As String = Server.MapPath("~") & "\Html\"
            Dim myFile As New FileInfo(filePath & "ProgressNotes_Nurses.html")
            Dim myText As StreamReader = myFile.OpenText()
            htmlData = Server.HtmlDecode(myText.ReadToEnd)

            myText.Close()
            objGenFx.HospitalInformation(htmlData, "")

            dtAdmissions = objInPatient.GetPatientAdmissonsListForPrint(Request("PT_NO"), "")

            ' Single quotes in DoCode are doubled so the value stays inside the quoted literal of
            ' the filter expression passed to GetDatatable.
            dtDoctor = objDoctors.GetDatatable("A.DO_CODE = '" & Replace(Request("DoCode"), "'", "''") & "'", "", "", "")

            sIPInfo = GenerateIpPatientInfo("")
            htmlData = htmlData.Replace("[tableIPPatientInfo]", sIPInfo)

            ' If AddNursingNotes fails it returns Nothing, and String.Replace treats a null
            ' replacement as empty, so the placeholder is simply removed.
            htmlData = htmlData.Replace("[NursingCarePlan]", AddNursingNotes(Request("IP_NO")))

            PatientRecordDiv.InnerHtml = htmlData

        Catch ex As Exception
            Dim objGenFx = New GenFunction()
            objGenFx.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a five-column table (date, plan of action, time, note, user) from the notes for one
    ''' IP number. The header row is always written, so no notes gives a header-only table. Any
    ''' exception is logged and Nothing is returned instead of partial markup.
    ''' </summary>
    Private Function AddNursingNotes(ByVal IP_No As String) As String
        Try

            Dim objIpNursingNoteBll As New IPNursingNotesBLL()
            Dim dtNursingNote As New DataTable
            Dim html As New System.Text.StringBuilder

            dtNursingNote = objIpNursingNoteBll.GetNursingNotes(IP_No, DateTime.MinValue, "ORA")

            html.AppendLine(" <table class='TableData TableDataHover' border='1px solid black' cellpadding='1' cellspacing='0' width='98%' >")
            html.AppendLine("  <tr class='tr_head'>")
            html.AppendLine("  <td style='width:10%'><b>Date</b></td>")
            html.AppendLine("  <td style='width:20%'><b>Plan of Action</b></td>")
            html.AppendLine("  <td style='width:10%'><b>Time</b></td>")
            html.AppendLine("  <td style='width:50%'><b>Progress Notes</b></td>")
            html.AppendLine("  <td style='width:10%'><b>User</b></td>")
            html.AppendLine("   </tr>")
            If dtNursingNote.Rows.Count > 0 Then
                Dim objGenFx = New GenFunction()
                Dim dtNoteDate As DateTime
                Dim dtPrevNoteDate As DateTime
                For Each drNursingnote As DataRow In dtNursingNote.Rows
                    html.AppendLine("<tr class='tr_fst_color'>")
                    ' Only the date part before the first space is parsed. dtPrevNoteDate starts at
                    ' DateTime's default value, so the first row always shows its date. Later rows
                    ' leave the Date cell empty when they fall on the same day as the row just
                    ' before them. Grouping therefore depends on the rows arriving in date order.
                    objGenFx.ConvertToDate(Split(drNursingnote("NursingNote_Date"))(0), dtNoteDate, "dd/MM/yyyy")
                    If dtPrevNoteDate <> dtNoteDate Then
                        ' The cell shows the original text before the first space, not the parsed
                        ' DateTime, so it keeps the stored formatting.
                        html.AppendLine("<td style='width:10%'>" & Server.HtmlEncode(Split(drNursingnote("NursingNote_Date"))(0)) & "</td>")

                    Else
                        html.AppendLine("<td style='width:10%'></td>")
                    End If


                    ' Convert.ToString turns DBNull into an empty string, so null columns give
                    ' empty cells rather than errors.
                    html.AppendLine("<td style='width:20%'>" & Server.HtmlEncode(Convert.ToString(drNursingnote("Planof_Action"))) & "</td>")
                    html.AppendLine("<td style='width:10%'>" & Server.HtmlEncode(Convert.ToString(drNursingnote("NursingNote_Time"))) & "</td>")
                    html.AppendLine("<td style='width:50%'>" & Server.HtmlEncode(Convert.ToString(drNursingnote("Nursing_Note"))) & "</td>")
                    html.AppendLine("<td style='width:10%'>" & Server.HtmlEncode(Convert.ToString(drNursingnote("UseName"))) & "</td>")
                    html.AppendLine("</tr>")
                    ' Recorded after the row is written so the next row compares against the
                    ' previous row's day, not its own.
                    dtPrevNoteDate = dtNoteDate
                Next

            End If
            html.AppendLine("</table>")

            Return html.ToString()
        Catch ex As Exception
            Dim objGenFx = New GenFunction()
            objGenFx.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return Nothing
        End Try
    End Function

End Class
