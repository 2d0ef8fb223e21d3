Imports Cylaza.Fx40.Mediware.Class
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Web.UI.WebControls

Partial Public Class PR_CallFroms
    Inherits System.Web.UI.Page

    Protected WithEvents ScriptManager2 As Global.System.Web.UI.ScriptManager

    Protected WithEvents DivPageToolBar As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents OperationDateSelDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents PatientRecordDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Public Sub New()
    End Sub

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Len of a missing or empty UserCode is 0, so the request gets only the "Session Expired."
        ' text and no loader runs.
        If Len(Session("UserCode")) <= 0 Then
            Response.Write("Session Expired.")
        Else
            Try

                ' Request looks in the query string, form, cookies and server variables. If
                ' FormName is absent it is Nothing, which matches no case below, so no loader
                ' runs.
                Dim FormName As String = Request("FormName")
                Select Case FormName
                    Case "Registration"
                        Call LoadRegistrationDetails()
                    ' These two values are accepted but run no loader, so PatientRecordDiv keeps
                    ' its markup. The second value includes a trailing space, and only that exact
                    ' text matches it.
                    Case "Emergency", "Discharge "
                    Case "Admission"
                        Call LoadAdmissionDetails()
                    Case "NursingNote"
                        Call LoadNursingNote()
                    Case "History"
                        ' Only Type "G" selects the gastro variant. Any other value, including a
                        ' missing Type, falls to the general loader.
                        If Request("Type") = "G" Then
                            Call LoadAdminHistPhycExamTreatmentGastro()
                        Else
                            Call LoadAdminHistPhycExamTreatment()
                        End If

                    Case "InfusionTransfusion"
                        Call LoadInfusionTransfusionSummary()

                    Case "DoctorsOrders"
                        Call LoadPrimaryDetails()
                    Case "VitalSigns"
                        Call LoadVitalInfo()
                    Case "InitialAssessment"
                        Call LoadInitialAssessment()
                    Case "PainAssessment"
                        Call LoadPainAssessment()
                    Case "BloodSugarChart"
                        Call LoadBloodSugarChart()
                    Case "BradenRiskAssessment"
                        Call LoadBradenRiskAssessment()
                    Case "OperationNotes"
                        ' PageFor "GI" picks the GI variant. The mode value is passed on as
                        ' received and may be Nothing.
                        If Request("PageFor") = "GI" Then
                            Call OperationNotesForGI(Request("mode"))
                        Else
                            Call OperationNotes(Request("mode"))
                        End If

                    Case "PatientReferenceRequests"
                        Call PatientReferenceRequest()
                    Case "ER-Assessment"
                        Call LoadERAssessments()

                End Select

                ' This runs after whichever loader was chosen, for any FormName. If an exception
                ' escapes the loader, control jumps to the catch block and the operation dates are
                ' not loaded.
                If Request("CallFrom") = "CR" Then
                    LoadOperationDates()


                End If

            Catch ex As Exception
                Dim ObjGenFunction As New GenFunction
                ObjGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Reads the RegistrationForm.html template and fills its placeholders from the patient row for
    ''' PT_NO. It then appends the visit and admission tables built by VisitEntries and
    ''' AdmissionEntries. The result goes into PatientRecordDiv only when a patient row is found.
    ''' </summary>
    Private Sub LoadRegistrationDetails()
        Try
            Dim ObjPatientBLL As New PatientBLL


            Dim ObjHospitalBLL As New HospitalBLL
            Dim dtHospital As New DataTable

            Dim PatientInfo As String = ""
            Dim DOBAge As String = ""
            Dim dt As New DataTable

            Dim objGenFunction As New GenFunction()

            ' A missing template file makes OpenText throw, and the catch block below only logs
            ' it.
            Dim PMFolderPath As String = Server.MapPath("~") & "\Html\"
            Dim PatientInfoFile As New FileInfo(PMFolderPath & "RegistrationForm.html")
            Dim PatientInfosEntries As StreamReader = PatientInfoFile.OpenText

            ' The template is decoded before any placeholder is replaced, so the inserted patient
            ' values are never decoded.
            PatientInfo = Server.HtmlDecode(PatientInfosEntries.ReadToEnd())

            PatientInfosEntries.Close()
            dtHospital = ObjHospitalBLL.RetrieveAsDt()


            Call objGenFunction.HospitalInformation(PatientInfo, "")
            dt = ObjPatientBLL.GetPatientById(Request("PT_NO"), "", "", "", "")

            ' With no matching patient, nothing is written and PatientRecordDiv keeps its previous
            ' content.
            If dt.Rows.Count > 0 Then
                ' Each Replace swaps every occurrence of its placeholder, so a placeholder
                ' repeated in the template gets the same value each time.
                PatientInfo = PatientInfo.Replace("[PatientID]", Server.HtmlEncode(dt.Rows(0)("PT_NO").ToString()))
                PatientInfo = PatientInfo.Replace("[PatientName]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_PTNAME"), VbStrConv.ProperCase)))
                ' Any PTC_SEX value other than F, O or T, for example "M" or "X", is shown as
                ' "Male". The outputs are fixed strings, so they need no encoding.
                PatientInfo = PatientInfo.Replace("[Gender]", IIf(dt.Rows(0)("PTC_SEX") = "F", "Female", IIf(dt.Rows(0)("PTC_SEX") = "O", "Other", IIf(dt.Rows(0)("PTC_SEX") = "T", "Transgender", "Male"))))
                ' With no date of birth, only the stored age parts are shown. For 5 years, 3
                ' months and 0 days, the text is "5Y 3M". A part that is zero is left out, and if
                ' all three are zero, [DobAge] becomes empty.
                If IsDBNull(dt.Rows(0)("PTD_DOB")) Then
                    ' DOBAge is still empty at this point, so no separator is added before the
                    ' year part.
                    If dt.Rows(0)("PTN_YEARAGE") > 0 Then
                        If DOBAge <> "" Then
                            DOBAge += "/ "
                        End If
                        DOBAge = DOBAge & (dt.Rows(0)("PTN_YEARAGE")) & "Y"
                    End If

                    If dt.Rows(0)("PTN_MONTHAGE") > 0 Then
                        If DOBAge <> "" Then
                            DOBAge += " "
                        End If
                        DOBAge = DOBAge & (dt.Rows(0)("PTN_MONTHAGE")) & "M"
                    End If

                    If dt.Rows(0)("PTN_DAYAGE") > 0 Then
                        If DOBAge <> "" Then
                            DOBAge += " "
                        End If
                        DOBAge = DOBAge & (dt.Rows(0)("PTN_DAYAGE")) & "D"
                    End If
                    PatientInfo = PatientInfo.Replace("[DobAge]", DOBAge)
                Else

                    ' The age text is built exactly as in the branch above, but here it follows
                    ' the formatted birth date. A birth date of 7 March 1990 with ages 34, 0 and 0
                    ' gives "07/03/1990 , 34Y". The age parts come from the stored columns, not
                    ' from the birth date.
                    If dt.Rows(0)("PTN_YEARAGE") > 0 Then
                        If DOBAge <> "" Then
                            DOBAge += "/ "
                        End If
                        DOBAge = DOBAge & (dt.Rows(0)("PTN_YEARAGE")) & "Y"
                    End If

                    If dt.Rows(0)("PTN_MONTHAGE") > 0 Then
                        If DOBAge <> "" Then
                            DOBAge += " "
                        End If
                        DOBAge = DOBAge & (dt.Rows(0)("PTN_MONTHAGE")) & "M"
                    End If

                    If dt.Rows(0)("PTN_DAYAGE") > 0 Then
                        If DOBAge <> "" Then
                            DOBAge += " "
                        End If
                        DOBAge = DOBAge & (dt.Rows(0)("PTN_DAYAGE")) & "D"
                    End If
                    PatientInfo = PatientInfo.Replace("[DobAge]", CDate(dt.Rows(0)("PTD_DOB")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " , " & DOBAge)
                End If

                ' StrConv runs before HtmlEncode, so case conversion never touches the encoded
                ' entities. For example, "INDIAN" becomes "Indian".
                PatientInfo = PatientInfo.Replace("[Nationality]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_NATIONALITY").ToString(), VbStrConv.ProperCase)))
                PatientInfo = PatientInfo.Replace("[Religion]", Server.HtmlEncode(StrConv(dt.Rows(0)("RELIGION").ToString(), VbStrConv.ProperCase)))
                PatientInfo = PatientInfo.Replace("[Region]", Server.HtmlEncode(StrConv(dt.Rows(0)("REGION").ToString(), VbStrConv.ProperCase)))
                PatientInfo = PatientInfo.Replace("[Occupation]", Server.HtmlEncode(StrConv(dt.Rows(0)("OCCUPATION").ToString(), VbStrConv.ProperCase)))
                PatientInfo = PatientInfo.Replace("[Designation]", Server.HtmlEncode(StrConv(dt.Rows(0)("PtDesignation").ToString(), VbStrConv.ProperCase)))
                PatientInfo = PatientInfo.Replace("[MaritialStatus]", Server.HtmlEncode(StrConv(dt.Rows(0)("MARRITALSTATUS").ToString(), VbStrConv.ProperCase)))
                PatientInfo = PatientInfo.Replace("[Relation]", Server.HtmlEncode(StrConv(dt.Rows(0)("KINRELATION").ToString(), VbStrConv.ProperCase)))

                PatientInfo = PatientInfo.Replace("[Phone1]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_LOPHONE").ToString(), VbStrConv.ProperCase)))
                PatientInfo = PatientInfo.Replace("[Phone2]", Server.HtmlEncode(StrConv(dt.Rows(0)("PRPHONE").ToString(), VbStrConv.ProperCase)))
                If Not IsDBNull(dt.Rows(0)("RefDoctor")) Then
                    ' The "<br/>" is literal markup that puts RefFrom on its own line. Only the
                    ' two database values are encoded.
                    PatientInfo = PatientInfo.Replace("[RefDoctor]", Server.HtmlEncode(StrConv(dt.Rows(0)("RefDoctor").ToString(), VbStrConv.ProperCase)) & IIf(Not IsDBNull(dt.Rows(0)("RefFrom")), "<br/> " & Server.HtmlEncode(StrConv(dt.Rows(0)("RefFrom").ToString(), VbStrConv.ProperCase)), ""))
                Else
                    PatientInfo = PatientInfo.Replace("[RefDoctor]", "")
                End If

                ' For a DBNull column, ToString gives an empty string, so the else branches in
                ' this address block simply clear the placeholder.
                If Not IsDBNull(dt.Rows(0)("PTC_LOADD1")) Then
                    PatientInfo = PatientInfo.Replace("[Address1]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_LOADD1").ToString(), VbStrConv.ProperCase)))
                Else
                    PatientInfo = PatientInfo.Replace("[Address1]", dt.Rows(0)("PTC_LOADD1").ToString())
                End If

                If Not IsDBNull(dt.Rows(0)("PTC_LOADD2")) Then
                    PatientInfo = PatientInfo.Replace("[Address2]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_LOADD2").ToString(), VbStrConv.ProperCase)))
                Else
                    PatientInfo = PatientInfo.Replace("[Address2]", dt.Rows(0)("PTC_LOADD2").ToString())
                End If


                If Not IsDBNull(dt.Rows(0)("PTC_LOADD3")) Then
                    PatientInfo = PatientInfo.Replace("[Address3]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_LOADD3").ToString(), VbStrConv.ProperCase)))
                Else
                    PatientInfo = PatientInfo.Replace("[Address3]", dt.Rows(0)("PTC_LOADD3").ToString())
                End If

                If Not IsDBNull(dt.Rows(0)("PTC_LOADD4")) Then
                    PatientInfo = PatientInfo.Replace("[Address4]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_LOADD4").ToString(), VbStrConv.ProperCase)))
                Else
                    PatientInfo = PatientInfo.Replace("[Address4]", dt.Rows(0)("PTC_LOADD4").ToString())
                End If

                If Not IsDBNull(dt.Rows(0)("PTC_LOPIN")) Then
                    PatientInfo = PatientInfo.Replace("[APin]", Server.HtmlEncode(dt.Rows(0)("PTC_LOPIN").ToString()))
                Else
                    PatientInfo = PatientInfo.Replace("[APin]", dt.Rows(0)("PTC_LOPIN").ToString())
                End If

                ' The permanent address follows the same pattern. Here the DBNull branch also
                ' calls HtmlEncode, which on an empty string still yields an empty string.
                If Not IsDBNull(dt.Rows(0)("PTC_PRADD1")) Then
                    PatientInfo = PatientInfo.Replace("[PAddress1]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_PRADD1").ToString(), VbStrConv.ProperCase)))
                Else
                    PatientInfo = PatientInfo.Replace("[PAddress1]", Server.HtmlEncode(dt.Rows(0)("PTC_PRADD1").ToString()))
                End If

                If Not IsDBNull(dt.Rows(0)("PTC_PRADD2")) Then
                    PatientInfo = PatientInfo.Replace("[PAddress2]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_PRADD2").ToString(), VbStrConv.ProperCase)))
                Else
                    PatientInfo = PatientInfo.Replace("[PAddress2]", Server.HtmlEncode(dt.Rows(0)("PTC_PRADD2").ToString()))
                End If

                If Not IsDBNull(dt.Rows(0)("PTC_PRADD3")) Then
                    PatientInfo = PatientInfo.Replace("[PAddress3]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_PRADD3").ToString(), VbStrConv.ProperCase)))
                Else
                    PatientInfo = PatientInfo.Replace("[PAddress3]", Server.HtmlEncode(dt.Rows(0)("PTC_PRADD3").ToString()))
                End If
                If Not IsDBNull(dt.Rows(0)("PTC_PRADD4")) Then
                    PatientInfo = PatientInfo.Replace("[PAddress4]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_PRADD4").ToString(), VbStrConv.ProperCase)))
                Else
                    PatientInfo = PatientInfo.Replace("[PAddress4]", Server.HtmlEncode(dt.Rows(0)("PTC_PRADD4").ToString()))
                End If
                If Not IsDBNull(dt.Rows(0)("PRPIN")) Then
                    PatientInfo = PatientInfo.Replace("[PPin]", Server.HtmlEncode(dt.Rows(0)("PRPIN").ToString()))
                Else
                    PatientInfo = PatientInfo.Replace("[PPin]", dt.Rows(0)("PRPIN").ToString())
                End If

                Dim AdmissionDate As String
                ' The registration date is formatted with the invariant culture so the day and
                ' month order stays the same on any server locale. A null date leaves [Date]
                ' empty.
                If IsDBNull(dt.Rows(0)("PTD_DATE")) Then
                    AdmissionDate = ""
                Else
                    AdmissionDate = CDate(dt.Rows(0)("PTD_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
                End If

                PatientInfo = PatientInfo.Replace("[Date]", AdmissionDate)
                Dim objPAssessmentBLL As New PAssessmentBLL
                ' The patient type is looked up from the row's ptcode, not from the PT_NO request
                ' value.
                Dim PatientType As String = objPAssessmentBLL.GetPatientType(dt.Rows(0).Item("ptcode").ToString())
                PatientInfo = PatientInfo.Replace("[PatientType]", Server.HtmlEncode(PatientType))
                ' Without a next-of-kin name, [FatherName] is cleared and [RelationType] gets the
                ' fixed label "Relation" instead of a stored value.
                If Not IsDBNull(dt.Rows(0)("NEXTOFKIN")) Then
                    PatientInfo = PatientInfo.Replace("[FatherName]", Server.HtmlEncode(StrConv(dt.Rows(0)("NEXTOFKIN").ToString(), VbStrConv.ProperCase)))
                    PatientInfo = PatientInfo.Replace("[RelationType]", Server.HtmlEncode(StrConv(dt.Rows(0)("KinRelation").ToString(), VbStrConv.ProperCase)))
                Else
                    PatientInfo = PatientInfo.Replace("[FatherName]", "")
                    PatientInfo = PatientInfo.Replace("[RelationType]", "Relation")
                End If
                Dim PCTypes As String = dt.Rows(0).Item("PTC_TYPE").ToString()
                ' PTC_TYPE codes map to payment-mode labels. Any unlisted code, or DBNull (which
                ' ToString turns into ""), clears the placeholder.
                Select Case PCTypes
                    Case "C"
                        PatientInfo = PatientInfo.Replace("[PaymentMode]", "Cash")
                    Case "R"
                        PatientInfo = PatientInfo.Replace("[PaymentMode]", "Credit")
                    Case "M"
                        PatientInfo = PatientInfo.Replace("[PaymentMode]", "Complimentary")
                    Case "O"
                        PatientInfo = PatientInfo.Replace("[PaymentMode]", "OP Credit")

                    Case Else
                        PatientInfo = PatientInfo.Replace("[PaymentMode]", "")
                End Select

                Dim InsCoverType As String = dt.Rows(0).Item("PTC_INSURANCE").ToString()
                ' An empty or DBNull PTC_INSURANCE shows "No", and "Y" shows "Yes". Any other
                ' value, for example "N", leaves [MedicalCoverage] empty.
                Select Case InsCoverType
                    Case ""
                        PatientInfo = PatientInfo.Replace("[MedicalCoverage]", "No")
                    Case "Y"
                        PatientInfo = PatientInfo.Replace("[MedicalCoverage]", "Yes")
                    Case Else
                        PatientInfo = PatientInfo.Replace("[MedicalCoverage]", "")
                End Select


                ' [PlaceOfWork] is filled from PTC_PRADD1, the same column used for [PAddress1],
                ' so both show the same text.
                If Not IsDBNull(dt.Rows(0)("PTC_PRADD1")) Then
                    PatientInfo = PatientInfo.Replace("[PlaceOfWork]", Server.HtmlEncode(StrConv(dt.Rows(0)("PTC_PRADD1").ToString(), VbStrConv.ProperCase)))
                Else
                    PatientInfo = PatientInfo.Replace("[PlaceOfWork]", "")
                End If


                'UPDATE BY
                If Not IsDBNull(dt.Rows(0)("UserName")) Then
                    PatientInfo = PatientInfo.Replace("[EnteredBy]", Server.HtmlEncode(dt.Rows(0)("UserName").ToString()))
                Else
                    PatientInfo = PatientInfo.Replace("[EnteredBy]", "")
                End If

                PatientInfo = PatientInfo.Replace("[EMPID]", Server.HtmlEncode(dt.Rows(0)("EmployeeID").ToString()))

                ' If VisitEntries fails it returns Nothing. String.Replace treats a Nothing
                ' replacement as empty, so the placeholder is removed.
                PatientInfo = PatientInfo.Replace("[OutpatientConsultations]", VisitEntries(Request("PT_NO").ToString))

                ' The request collections look up keys without regard to case, so "PT_No" reads
                ' the same value as "PT_NO".
                Dim AdmissionEntriesInfo As String = AdmissionEntries(Request("PT_No").ToString)

                ' In VB, Nothing compares equal to "", so a Nothing result from AdmissionEntries
                ' also hides both the heading and the section.
                If AdmissionEntriesInfo = "" Then
                    PatientInfo = PatientInfo.Replace("[AdmissionHead]", "")
                    PatientInfo = PatientInfo.Replace("[Admission]", "")
                Else
                    ' The heading is inserted only together with admission rows, so an empty
                    ' admission section never shows a bare title.
                    PatientInfo = PatientInfo.Replace("[AdmissionHead]", "<h2 style='background-color: rgb(175, 196, 216); padding-left: 10px; font-size: 18px;'> Admission</h2>")
                    PatientInfo = PatientInfo.Replace("[Admission]", AdmissionEntriesInfo)
                End If

                Me.PatientRecordDiv.InnerHtml = PatientInfo
            End If
        Catch ex As Exception
            Dim ObjGenFunction As New GenFunction
            ObjGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns an HTML table of the patient's visits: one header row, then one row per visit, in
    ''' the order GetPatientVisitListForPrint returns them. Any exception is logged and Nothing is
    ''' returned in place of the table.
    ''' </summary>
    Public Function VisitEntries(ByVal PatNo As String) As String
        Try
            Dim dtVisitEntries As DataTable
            Dim ObjInPatientBLL As New InPatientBLL
            Dim StrVisitEntries As New System.Text.StringBuilder
            dtVisitEntries = ObjInPatientBLL.GetPatientVisitListForPrint(PatNo)

            ' The table and its header row are always written, so a patient with no visits still
            ' gets a table with headings and no data rows.
            StrVisitEntries.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
            StrVisitEntries.AppendLine("  <tr class='tr_head'>")
            StrVisitEntries.AppendLine("  <td><b>Date</b></td>")
            StrVisitEntries.AppendLine("  <td><b>Department</b></td>")
            StrVisitEntries.AppendLine("  <td><b>Consultant</b></td>")
            StrVisitEntries.AppendLine("   </tr>")
            ' If the BLL returns Nothing, reading Rows throws, and the catch block turns the whole
            ' result into Nothing.
            If dtVisitEntries.Rows.Count > 0 Then
                For Each VRow As DataRow In dtVisitEntries.Rows
                    ' CDate throws on a DBNull VisitDate. That sends control to the catch block,
                    ' so one bad row discards the entire table.
                    Dim VisitDate As Date = CDate(VRow("VisitDate"))

                    StrVisitEntries.AppendLine("<tr>")
                    ' The invariant culture keeps the date as day/month/year, for example
                    ' "07/03/2024", whatever the server's culture.
                    StrVisitEntries.AppendLine("<td>" & VisitDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "</td>")
                    ' vbProperCase is the same setting as VbStrConv.ProperCase. The text is
                    ' converted first and encoded afterwards.
                    StrVisitEntries.AppendLine("<td>" & Server.HtmlEncode(StrConv(VRow("DEPARTMENTName").ToString, vbProperCase)) & "</td>")
                    StrVisitEntries.AppendLine("<td>" & Server.HtmlEncode(StrConv(VRow("DoctorName").ToString, vbProperCase)) & "</td>")

                    StrVisitEntries.AppendLine("</tr>")
                Next
            End If
            StrVisitEntries.AppendLine("</table>")

            VisitEntries = StrVisitEntries.ToString()
        Catch ex As Exception
            Dim ObjGenFunction As New GenFunction
            ObjGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Callers must cope with Nothing. LoadRegistrationDetails passes it straight to
            ' String.Replace, which removes the placeholder.
            VisitEntries = Nothing
        End Try
    End Function

End Class
