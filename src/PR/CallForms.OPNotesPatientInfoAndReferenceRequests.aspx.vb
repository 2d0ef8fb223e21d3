' Builds HTML fragments for patient pages: a patient header table for outpatient or inpatient
' notes, and a printable reference-request sheet. generateOPPatientInfoForOPNotes reads PT_NO, and
' on the inpatient path IP_NO, from the current request. It fetches patient rows through the
' business-layer classes and concatenates a table string that it returns. PatientReferenceRequest
' loads an HTML template from the site's Html folder, replaces bracketed placeholders with patient
' data and a table of doctor references, and writes the result into PatientRecordDiv. Both methods
' catch every exception, returning Nothing or an empty string.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Web.Security
Imports System.Data.OleDb
Imports System.DateTime
Imports System.Math
Imports ReportHeader

Partial Class PR_CallFroms
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns the header markup as a string. A mode of "OP" takes the outpatient path, which uses
    ''' PTC_* patient columns and the first visit row. Any other value, including the default empty
    ''' string, takes the inpatient path, which uses the columns from GetInPatientInfo. Only row 0
    ''' of each table is read. An exception anywhere returns Nothing, so a caller never receives
    ''' partially built markup.
    ''' </summary>
    Public Function generateOPPatientInfoForOPNotes(Optional ByVal mode As String = "") As String
        Dim inPt As New InPatientBLL
        Dim ptInfo As New DataTable
        Dim oVisits As New DataTable
        Dim HTML As String = ""
        Dim objGenFun As New GenFunction
        Dim objPatientBLL As New PatientBLL
        Dim objOpConsultBLL As New OpConsultBLL  'CREATE OBJECT FOR OPCONSULTBLL
        Try

            ' The table start and the Patient ID label are written before either branch. If no
            ' patient row is found later, the returned string holds only this opening markup.
            HTML += "<table width='100%' class='CommonTable  TableData'>"
            HTML += "<tbody><tr>"
            HTML += "<td bgcolor='#F5F5F5' class='style1'>Patient ID</td>"
            If mode = "OP" Then
                ' Both lookups use PT_NO from the request. ptInfo supplies the demographic cells,
                ' and oVisits is consulted only for the Visit Date cell.
                ptInfo = objPatientBLL.GetPatientById(Request("PT_NO"), "", "", "", "")
                oVisits = objOpConsultBLL.GetOpVisits(Request("PT_NO"), "", 0)
                If ptInfo.Rows.Count > 0 Then
                    HTML += "<td class='PatientDetails'><strong>" & Server.HtmlEncode(Request("pt_no")) & "</strong></td>"
                    HTML += "<td bgcolor='#F5F5F5'>Gender / Age</td>"
                    ' The cell is filled only when sex and year age are both present. Month and
                    ' day age are not checked, and a DBNull in either converts to an empty string.
                    ' Any sex value other than "M" prints as "F". For example, M, 34, 2 and 5 give
                    ' "M/34 Years, 2 Months, 5 Days".
                    If Not IsDBNull(ptInfo.Rows(0)("PTC_SEX")) And Not IsDBNull(ptInfo.Rows(0)("PTN_YEARAGE")) Then
                        HTML += "<td class='PatientDetails'><strong>" & IIf(ptInfo.Rows(0)("PTC_SEX") = "M", "M", "F") & "/" & ptInfo.Rows(0)("PTN_YEARAGE").ToString & " Years, " & ptInfo.Rows(0)("PTN_MONTHAGE").ToString & " Months, " & ptInfo.Rows(0)("PTN_DAYAGE").ToString & " Days" & "</strong></td>"
                    Else
                        HTML += "<td><strong></strong></td>"
                    End If
                    HTML += "</tr>"
                    HTML += "<tr>"
                    HTML += "<td width='10%' bgcolor='#F5F5F5'>Patient Name</td>"
                    If Not IsDBNull(ptInfo.Rows(0)("PTC_PTNAME")) Then
                        ' ProperCase capitalises each word before encoding, so "ABC DEF" is shown
                        ' as "Abc Def".
                        HTML += "<td width='37%' class='PatientDetails'><strong>" & Server.HtmlEncode(StrConv(ptInfo.Rows(0)("PTC_PTNAME").ToString, VbStrConv.ProperCase)) & "</strong></td>"
                    Else
                        HTML += "<td width='37%'><strong></strong></td>"
                    End If
                    HTML += "<td bgcolor='#F5F5F5'>DOB</td>"
                    If Not IsDBNull(ptInfo.Rows(0)("PTD_DOB")) Then
                        ' The stored date goes through ToString and then CDate, so it is parsed
                        ' with the server's current culture before GetDateString renders it as
                        ' day/month/year.
                        HTML += " <td class='PatientDetails'><strong>" & objGenFun.GetDateString(CDate(ptInfo.Rows(0)("PTD_DOB").ToString), "dd/MM/yyyy") & "</strong></td>"
                    Else
                        HTML += " <td><strong></strong></td>"
                    End If
                    HTML += "</tr>"
                    HTML += " <tr>"
                    HTML += "<td bgcolor='#F5F5F5' class='style1'>Address</td>"
                    If Not IsDBNull(ptInfo.Rows(0)("PTC_LOADD1")) Then
                        HTML += " <td class='PatientDetails'><strong>" & Server.HtmlEncode(CStr(ptInfo.Rows(0)("PTC_LOADD1"))) & "</strong></td>"
                    Else
                        HTML += " <td><strong></strong></td>"
                    End If
                    HTML += "<td bgcolor='#F5F5F5'>Visit Date</td>"
                    If oVisits.Rows.Count > 0 Then
                        If Not IsDBNull(oVisits.Rows(0)("VisitDate")) Then

                            ' A vsd_date value in the request overrides the first visit row's
                            ' date. It is used only when that row exists and its VisitDate is
                            ' non-null; otherwise the cell stays empty even if vsd_date was
                            ' supplied.
                            If Request("vsd_date") <> "" Then
                                HTML += "<td class='PatientDetails'><strong>" & objGenFun.GetDateString(CDate(Request("vsd_date")), "dd/MM/yyyy") & "</strong></td>"
                            Else
                                HTML += "<td class='PatientDetails'><strong>" & objGenFun.GetDateString(CDate(oVisits.Rows(0)("VisitDate")), "dd/MM/yyyy") & "</strong></td>"
                            End If

                        Else
                            HTML += "<td><strong></strong></td>"
                        End If
                    Else
                        HTML += "<td><strong></strong></td>"
                    End If
                    HTML += "</tr>"
                    HTML += " <tr>"
                    HTML += "<td bgcolor='#F5F5F5' class='style1'></td>"
                    ' The second address row shows address 2 followed by a comma and address 3.
                    ' For example, "Main Road" and "North Town" give "Main Road,North Town". When
                    ' address 2 is null, address 3 is shown alone.
                    If Not IsDBNull(ptInfo.Rows(0)("PTC_LOADD2")) Or Not IsDBNull(ptInfo.Rows(0)("PTC_LOADD3")) Then
                        If Not IsDBNull(ptInfo.Rows(0)("PTC_LOADD2")) Then
                            ' ToString turns a DBNull address 3 into an empty string, and an empty
                            ' address 3 suppresses the comma.
                            HTML += "<td class='PatientDetails'><strong>" & Server.HtmlEncode(CStr(ptInfo.Rows(0)("PTC_LOADD2") & IIf(ptInfo.Rows(0)("PTC_LOADD3").ToString = "", "", "," & ptInfo.Rows(0)("PTC_LOADD3")))) & "</strong></td>"
                        ElseIf Not IsDBNull(ptInfo.Rows(0)("PTC_LOADD3")) Then
                            HTML += "<td class='PatientDetails'><strong>" & Server.HtmlEncode(CStr(IIf(ptInfo.Rows(0)("PTC_LOADD3") = "", "", ptInfo.Rows(0)("PTC_LOADD3")))) & "</strong></td>"
                        Else
                            HTML += "<td><strong></strong></td>"
                        End If
                    Else
                        HTML += "<td><strong></strong></td>"
                    End If
                    HTML += "<td bgcolor='#F5F5F5'>Mobile Number</td>"
                    If Not IsDBNull(ptInfo.Rows(0)("PTC_MOBILE")) Then
                        HTML += " <td class='PatientDetails'><strong>" & Server.HtmlEncode(CStr(ptInfo.Rows(0)("PTC_MOBILE"))) & "</strong></td>"
                    Else
                        HTML += " <td><strong></strong></td>"
                    End If
                    HTML += "</tr>"

                    HTML += "</tr> </tbody></table>"
                End If
            Else
                ' Without IP_NO, the first row of the patient's admissions list supplies the
                ' admission number. If there are no admissions, GetPatientById is tried with mode
                ' passed through, and its first row's IP_NO is used. If both lookups return no
                ' rows, ptInfo stays empty, and neither the Patient ID value nor any detail rows
                ' are written.
                If Request("IP_NO") Is Nothing Then
                    oVisits = inPt.GetPatientAdmissonsList(Request("pt_no"))
                    If oVisits.Rows.Count > 0 Then
                        ptInfo = inPt.GetInPatientInfo(oVisits.Rows(0)("IP_NO").ToString)
                        HTML = HTML & "<td class='PatientDetails'><strong>" & Server.HtmlEncode(Request("pt_no")) & "</strong></td>"
                    Else
                        oVisits = objPatientBLL.GetPatientById(Request("PT_NO"), mode, "", "", "")
                        If oVisits.Rows.Count > 0 Then
                            ptInfo = inPt.GetInPatientInfo(oVisits.Rows(0)("IP_NO").ToString)
                            HTML = HTML & "<td class='PatientDetails'><strong>" & Server.HtmlEncode(Request("pt_no")) & "</strong></td>"
                        End If
                    End If
                Else
                    ' An explicit IP_NO skips the admission lookups and loads that admission
                    ' directly.
                    ptInfo = inPt.GetInPatientInfo(Request.QueryString("IP_NO").ToString)
                    HTML = HTML & "<td class='PatientDetails'><strong>" & Server.HtmlEncode(Request("pt_no")) & "</strong></td>"
                End If
                If ptInfo.Rows.Count > 0 Then
                    HTML += "<td bgcolor='#F5F5F5'>Gender / Age</td>"
                    If Not IsDBNull(ptInfo.Rows(0)("Sex")) And Not IsDBNull(ptInfo.Rows(0)("YearAge")) Then
                        ' This follows the same null rule as the outpatient path, but the order is
                        ' reversed: age first, then sex, e.g. "34 Years, 2 Months, 5 Days/M". Any
                        ' value other than "M" again prints "F".
                        HTML += "<td class='PatientDetails'><strong> " & ptInfo.Rows(0)("YearAge").ToString & " Years, " & ptInfo.Rows(0)("MonthAge").ToString & " Months, " & ptInfo.Rows(0)("DayAge").ToString & " Days" & "/" & IIf(ptInfo.Rows(0)("Sex") = "M", "M", "F") & "</strong></td>"
                    Else
                        HTML += "<td><strong></strong></td>"
                    End If
                    HTML += "</tr>"
                    HTML += "<tr>"
                    HTML += "<td width='10%' bgcolor='#F5F5F5'>Patient Name</td>"
                    If Not IsDBNull(ptInfo.Rows(0)("PatientName")) Then
                        HTML += "<td width='37%' class='PatientDetails'><strong>" & Server.HtmlEncode(StrConv(ptInfo.Rows(0)("PatientName").ToString, VbStrConv.ProperCase)) & "</strong></td>"
                    Else
                        HTML += "<td width='37%'><strong></strong></td>"
                    End If
                    HTML += "<td bgcolor='#F5F5F5'>DOB</td>"
                    If Not IsDBNull(ptInfo.Rows(0)("PTD_DOB")) Then
                        HTML += " <td class='PatientDetails'><strong>" & objGenFun.GetDateString(CDate(ptInfo.Rows(0)("PTD_DOB").ToString), "dd/MM/yyyy") & "</strong></td>"
                    Else
                        HTML += " <td><strong></strong></td>"
                    End If
                    HTML += "</tr>"
                    HTML += " <tr>"
                    HTML += "<td bgcolor='#F5F5F5' class='style1'>Address</td>"
                    If Not IsDBNull(ptInfo.Rows(0)("address1")) Then
                        HTML += " <td class='PatientDetails'><strong>" & Server.HtmlEncode(CStr(ptInfo.Rows(0)("address1"))) & "</strong></td>"
                    Else
                        HTML += " <td><strong></strong></td>"
                    End If
                    HTML += "<td bgcolor='#F5F5F5'>Admit Date</td>"
                    If Not IsDBNull(ptInfo.Rows(0)("AdmitDate")) Then
                        ' Admit date keeps the time in 12-hour form with AM/PM, unlike the
                        ' date-only DOB and visit date cells.
                        HTML += "<td class='PatientDetails'><strong>" & objGenFun.GetDateString(CDate(ptInfo.Rows(0)("AdmitDate")), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                    Else
                        HTML += "<td><strong></strong></td>"
                    End If
                    HTML += "</tr>"
                    HTML += " <tr>"
                    HTML += "<td bgcolor='#F5F5F5' class='style1'></td>"
                    If Not IsDBNull(ptInfo.Rows(0)("address2")) Or Not IsDBNull(ptInfo.Rows(0)("address3")) Then
                        If Not IsDBNull(ptInfo.Rows(0)("address2")) Then
                            ' On this path, IsDBNull on address3, rather than an empty-string
                            ' test, decides whether the comma and address3 are appended.
                            HTML += "<td class='PatientDetails'><strong>" & Server.HtmlEncode(CStr(ptInfo.Rows(0)("address2") & IIf(IsDBNull(ptInfo.Rows(0)("address3")), "", "," & ptInfo.Rows(0)("address3")))) & "</strong></td>"
                        ElseIf Not IsDBNull(ptInfo.Rows(0)("address3")) Then
                            HTML += "<td class='PatientDetails'><strong>" & Server.HtmlEncode(CStr(IIf(IsDBNull(ptInfo.Rows(0)("address3")), "", ptInfo.Rows(0)("address3")))) & "</strong></td>"
                        Else
                            HTML += "<td><strong></strong></td>"
                        End If
                    Else
                        HTML += "<td><strong></strong></td>"
                    End If
                    HTML += "<td bgcolor='#F5F5F5'>Bed</td>"
                    ' The bed number replaces the outpatient Mobile Number cell, so the fourth row
                    ' differs between the two paths.
                    If Not IsDBNull(ptInfo.Rows(0)("BedNo")) Then
                        HTML += " <td class='PatientDetails'><strong>" & Server.HtmlEncode(CStr(ptInfo.Rows(0)("BedNo"))) & "</strong></td>"
                    Else
                        HTML += " <td><strong></strong></td>"
                    End If
                    HTML += "</tr>"

                    HTML += "</tr> </tbody></table>"
                End If
            End If
            Return HTML
        Catch ex As Exception
            Return Nothing

        End Try
    End Function


    ''' <summary>
    ''' Builds the reference-request print page. The output is placed in the PatientRecordDiv
    ''' control; the only explicit return is the empty string from the exception handler. PT_NO and
    ''' IP_NO from the request select the patient and the references to list.
    ''' </summary>
    Public Function PatientReferenceRequest() As String
        Dim dtRef As New DataTable
        Dim dtAdmissions As New DataTable
        Dim dtPat As New DataTable
        Dim inPt As New InPatientBLL
        Dim objReference As New ReferenceBLL
        Dim HTML As String
        Dim RefString As String
        Dim myreader As StreamReader
        Dim objpatient As New PatientBLL
        Dim gen As New GenFunction
        Dim IP_NO, PT_NO As String
        Dim Address1, Address2 As String
        HTML = ""
        RefString = ""
        Try
            ' The template path is built from the application root, so the file is expected at
            ' Html\PatientReferenceRequest.htm under the site. A missing file throws, and the
            ' method returns an empty string without touching PatientRecordDiv.
            Dim filelocn As String = Server.MapPath("~") + "\Html\"
            Dim file As New FileInfo(filelocn + "PatientReferenceRequest.htm")
            myreader = file.OpenText
            ' The whole template is decoded before placeholders are replaced. Values inserted
            ' after this step are not decoded again.
            HTML = Server.HtmlDecode(myreader.ReadToEnd)
            myreader.Close()
            gen.HospitalInformation(HTML, "")
            PT_NO = Request("PT_NO")
            ' The patient lookup uses the "IP" mode, and the columns read below, including PtAge
            ' and ADMITDATE, come from that result. When no row is found, the patient placeholders
            ' stay in the page unreplaced.
            dtPat = objpatient.GetPatientById(PT_NO, "IP", "", "", "")
            If dtPat.Rows.Count > 0 Then
                ' Database text is HTML-encoded as it is inserted, because the template was
                ' decoded once and the finished string is written as raw markup.
                HTML = HTML.Replace("[PatientID]", Server.HtmlEncode(CStr(dtPat.Rows(0)("PT_NO"))))
                ' PT_NO, PTC_PTNAME and PtAge are converted with CStr without a null check. A
                ' DBNull in any of them throws, and the method returns an empty string.
                HTML = HTML.Replace("[PatientName]", Server.HtmlEncode(CStr(dtPat.Rows(0)("PTC_PTNAME"))))
                Address1 = ""
                Address2 = ""
                ' The two address variables start empty, so a null column clears its placeholder
                ' instead of leaving the bracketed text.
                If Not IsDBNull(dtPat.Rows(0)("PTC_LOADD1")) Then
                    Address1 = dtPat.Rows(0)("PTC_LOADD1").ToString
                End If
                If Not IsDBNull(dtPat.Rows(0)("PTC_LOADD2")) Then
                    Address2 = dtPat.Rows(0)("PTC_LOADD2").ToString
                End If
                HTML = HTML.Replace("[Address1]", Server.HtmlEncode(Address1))
                HTML = HTML.Replace("[Address2]", Server.HtmlEncode(Address2))
                HTML = HTML.Replace("[Sex]", GetGender(dtPat.Rows(0)("PTC_SEX")))
                HTML = HTML.Replace("[Age]", Server.HtmlEncode(CStr(dtPat.Rows(0)("PtAge"))))
                Dim DOB As DateTime
                If Not IsDBNull(dtPat.Rows(0)("PTD_DOB")) Then
                    ' ConvertToDate receives DOB as its target along with the stored date pattern.
                    ' DOB is then printed date-only with the invariant culture, so the output
                    ' keeps "/" separators whatever the server culture is.
                    gen.ConvertToDate(dtPat.Rows(0)("PTD_DOB"), DOB, "dd/MM/yyyy hh:mm:ss tt")
                    HTML = HTML.Replace("[DOB]", DOB.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))
                Else
                    HTML = HTML.Replace("[DOB]", "")
                End If
                Dim MobileNO As String = ""
                Dim Home As String = ""
                Dim Email As String = ""
                ' Mobile, home phone and email also default to empty strings, so null columns
                ' clear the [Mobile], [Home] and [Email] placeholders.
                If Not IsDBNull(dtPat.Rows(0)("PTC_MOBILE")) Then
                    MobileNO = dtPat.Rows(0)("PTC_MOBILE")
                End If
                If Not IsDBNull(dtPat.Rows(0)("PTC_LOPHONE")) Then
                    Home = dtPat.Rows(0)("PTC_LOPHONE")
                End If
                If Not IsDBNull(dtPat.Rows(0)("PTC_EMAIL")) Then
                    Email = dtPat.Rows(0)("PTC_EMAIL")
                End If
                Dim AdmitDate As DateTime
                gen.ConvertToDate(dtPat.Rows(0)("ADMITDATE"), AdmitDate, "dd/MM/yyyy hh:mm:ss tt")
                HTML = HTML.Replace("[Mobile]", Server.HtmlEncode(MobileNO))
                HTML = HTML.Replace("[Home]", Server.HtmlEncode(Home))
                HTML = HTML.Replace("[Email]", Server.HtmlEncode(Email))
                ' AdmitDate is printed date-only with the invariant culture, dropping the time
                ' that the source pattern carries.
                HTML = HTML.Replace("[AdmitDate]", AdmitDate.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture))
            End If
            ' The reference section requires at least one admission in the print list; with none,
            ' the [ReferenceDetails] placeholder is left as is. If there are admissions but no
            ' references, the placeholder is replaced by an empty string.
            dtAdmissions = inPt.GetPatientAdmissonsListForPrint(PT_NO, "")
            If dtAdmissions.Rows.Count > 0 Then
                ' IP_NO comes from the request and is passed to GetPtDocReference unchanged,
                ' together with PT_NO, to pick the references.
                IP_NO = Request("IP_NO")
                dtRef = objReference.GetPtDocReference(PT_NO, IP_NO)

                If dtRef.Rows.Count > 0 Then
                    RefString = "<table width='100%' border='0' cellspacing='1' cellpadding='2' class='TableData FS11 TableDataHover' id='tblPrevPresc'>"
                    RefString += "<tbody><tr class='TableHead'>"
                    RefString += "<th width='1%' height='18' >"
                    RefString += "Sl#"
                    RefString += "</th>"
                    RefString += "<th style='width: 15%' align='left'>"
                    RefString += "Referred To Dr. "
                    RefString += "</th>"
                    RefString += "<th style='width: 15%' align='left'>"
                    RefString += "Referred By Dr."
                    RefString += "</th>"
                    RefString += "<th style='width: 25%' align='left'>"
                    RefString += "Reason For Request"
                    RefString += "</th>"
                    RefString += "<th style='width: 25%' align='left'>"
                    RefString += "Notes & Recommendation"
                    RefString += "</th>"
                    RefString += "<th style='width: 5%' align='left'>"
                    RefString += "Request As"
                    RefString += "</th>"
                    RefString += "<th style='width: 5%' align='left'>"
                    RefString += "Referred To Date"
                    RefString += "</th>"
                    RefString += "<th style='width: 5%' align='left'>"
                    RefString += "Request Type"
                    RefString += "</th>"
                    RefString += "</tr>"
                    Dim i As Integer
                    i = 1
                    ' An empty filter keeps every row, and the sort lists rows in descending
                    ' VREQTODATE order. The counter i numbers them from 1, so with three
                    ' references the first row listed is 1 and the last is 3.
                    For Each dr1 As DataRow In dtRef.Select("", "VREQTODATE DESC")
                        RefString += "<tr>"
                        RefString += "<td align='center'>"
                        ' The integer counter is appended through string concatenation, giving the
                        ' serial number shown in the Sl# column.
                        RefString &= i
                        RefString += "</td>"
                        RefString += "<td>"
                        RefString += "Dr." & Server.HtmlEncode(Convert.ToString(dr1("DOCTORTONAME")))
                        RefString += "</td>"
                        RefString += "<td>"
                        RefString += "Dr." & Server.HtmlEncode(Convert.ToString(dr1("ReqDocName")))
                        RefString += "</td>"
                        RefString += "<td style='word-break: break-word;'>"
                        ' Free-text reasons are encoded and wrapped in a pre-wrap label, so line
                        ' breaks typed into the remark are kept in the printed page.
                        RefString += "<label style='white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlEncode(Convert.ToString(dr1("VISITREMARKS"))) & "</label>"
                        RefString += "</td>"
                        RefString += "<td style='word-break: break-word;'>"
                        ' Reply remarks get the same encoding and wrapping as the request reason.
                        RefString += "<label style='white-space: pre-wrap;word-break: break-word;'>" & Server.HtmlEncode(Convert.ToString(dr1("ReplyRemark"))) & "</label>"
                        RefString += "</td>"
                        RefString += "<td nowrap='nowrap'>"
                        RefString += Server.HtmlEncode(Convert.ToString(dr1("ReqType")))
                        RefString += "</td>"
                        RefString += "<td nowrap='nowrap'>"
                        ' The request date is appended in its default string form, so its format
                        ' follows the current culture rather than a fixed pattern.
                        RefString += dr1("VREQTODATE")
                        RefString += "</td>"
                        RefString += "<td nowrap='nowrap'>"
                        RefString += Server.HtmlEncode(Convert.ToString(dr1("VISITTYPE")))
                        RefString += "</td>"
                        RefString += "</tr>"
                        i = i + 1
                    Next
                    RefString += "</tbody>"
                    RefString += "</table>"
                End If
                ' The table is inserted unencoded because it is markup built here; only the cell
                ' values inside it were encoded.
                HTML = HTML.Replace("[ReferenceDetails]", RefString)
            End If
            ' The finished page goes into the server-side div. Nothing is written there if an
            ' earlier step threw.
            PatientRecordDiv.InnerHtml = HTML

        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
