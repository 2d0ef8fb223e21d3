' Renders an inpatient's doctors' orders page into PatientRecordDiv as one HTML string. A template
' file is read, its patient-info placeholder is filled, and it is passed to the
' hospital-information helper. Then each consultation for the IP_NO request value is rendered,
' newest first, into a StringBuilder. Each consultation block holds a date and doctor header, an
' investigations table, other investigations, a medicine advice table and other advice, and each
' section is written only when it has data. The built text replaces the details placeholder, and
' any exception is logged and swallowed instead of reaching the page.
Imports System.Data
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Reflection.MethodInfo
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.HtmlControls
Imports System.Text
Imports System.Web.UI.WebControls
Imports System.IO
Imports clsLabRequestForm


Partial Class PR_CallFroms
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Relies on the IP_NO request value and the PatientRecordDiv control; nothing is returned, and
    ''' the result exists only as the div's inner HTML.
    ''' </summary>
    Public Sub LoadPrimaryDetailsOLD()


        Dim GF As New GenFunction
        Try
            Dim medrequest As New DataTable()



            Dim ptname As String = ""

            Dim pname As String = ""
            Dim path As String

            ' Server.MapPath of the root gives the site's physical folder, so the template comes
            ' from its Html subfolder; a missing file throws and ends in the catch block.
            path = Server.MapPath("~") & "\Html\"
            Dim Fi As New FileInfo(path & "DoctorsOrders.htm")
            Dim objstreamreader As StreamReader = Fi.OpenText()
            ' The whole template is HTML-decoded once, before placeholders are filled, so
            ' fragments inserted later are not decoded again.
            pname = Server.HtmlDecode(objstreamreader.ReadToEnd())
            objstreamreader.Close()

            ptname = GenerateIpPatientInfo("")
            pname = pname.Replace("[tableIPPatientInfo]", ptname)

            GF.HospitalInformation(pname, "")

            Dim objIPConsult As New IPConsultBLL()
            Dim dtListIpConsult As New DataTable()
            Dim sbDetailsLink As New StringBuilder()
            Dim dvIpConsult As New DataView()
            ' If IP_NO is absent, the ToString call throws, the catch logs it, and the div keeps
            ' its previous content.
            dtListIpConsult = objIPConsult.EMR_IPAdmitList(Request("IP_NO").ToString(), "", "", 0.0)
            dvIpConsult = dtListIpConsult.DefaultView
            ' Sorting the view and then copying it with ToTable below is what makes the loop walk
            ' consultations newest first; the underlying table keeps its original row order.
            dvIpConsult.Sort = "VSD_DATE desc"
            sbDetailsLink.AppendLine("<div  style=''>")
            ' With no consultations the output is only the empty wrapper div.
            If dtListIpConsult.Rows.Count > 0 Then
                For Each drConsults As DataRow In dvIpConsult.ToTable.Rows


                    sbDetailsLink.AppendLine("<div style='float:left;width:100%;margin-bottom:10px;'>")
                    sbDetailsLink.AppendLine("<table width='100%' border='0' class='SlipClass' align='left' cellspacing='0' cellpadding='5' style='Margin-bottom:0px;'><tr>")
                    sbDetailsLink.AppendLine("<td style='text-align:left;width:40%;font-weight:bold;font-size:12px;border-bottom:1px dashed  gray;color:#0063C7;'>" & GF.GetDateString(drConsults("VSD_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                    sbDetailsLink.AppendLine("<td style='text-align:left;width:40%;font-weight:bold;font-size:12px;border-bottom:1px dashed  gray;color:#0063C7;'>" & "Dr. " + HttpUtility.HtmlEncode(Convert.ToString(drConsults("DOC_NAME"))) & "</td>")
                    sbDetailsLink.AppendLine("</tr></table>")
                    sbDetailsLink.AppendLine("</div>")
                    sbDetailsLink.AppendLine("<br>")


                    Dim objinv As New IPInvestigationBLL
                    Dim dtConsult As New IPConsultDto
                    Dim dtls As New DataTable

                    Dim AcName As String = ""

                    ' OPN_KEY ties each consultation to its investigations, its consultation
                    ' record and its medicine requests below.
                    dtls = objinv.LoadInvestigations(drConsults("OPN_KEY"), InvestigationDto.InvestigationType.All, Nothing, Nothing, Nothing, "")


                    dtConsult = objIPConsult.GetIPConsultation(drConsults("OPN_KEY"))

                    ' The heading and table opening are written only when rows exist, and the same
                    ' count check closes the table after the row loop.
                    If dtls.Rows.Count > 0 Then
                        sbDetailsLink.AppendLine("<h4 style='background-color: #F8F8F8;color: rgb(27, 25, 27);font-weight: bold;width:100%;float:left;text-align:left;margin:0px;'>Investigations</h4>")

                        sbDetailsLink.AppendLine("<table class='TableData' style='width:100%;'>")

                        sbDetailsLink.AppendLine("<tr>")
                        sbDetailsLink.AppendLine("<th class='TableHead' align='left' style='width:5px;'>Sl#</th>")

                        sbDetailsLink.AppendLine("<th class='TableHead' align='left;'  style='text-align:left;' >Description</th>")
                        sbDetailsLink.AppendLine("<th class='TableHead' align='left' style='' >Remarks</th>")
                        sbDetailsLink.AppendLine("</tr>")

                    End If
                    ' These Dims are initialised on each pass of the consultation loop, so cnt
                    ' numbers each consultation's investigations from 1 and the first
                    ' investigation gets a date heading.
                    Dim reqdate As Date = Nothing
                    Dim cnt As Integer = 0
                    ' Rows are ordered by procedure name, not date, so a date row is written
                    ' whenever the date changes between neighbouring rows; if one procedure's rows
                    ' span dates A then B and the next procedure starts with A, date A is printed
                    ' twice.
                    For Each dr As DataRow In dtls.Select("", "PROCNAME Asc")
                        If dr("reqdate") <> reqdate Then
                            reqdate = dr("reqdate")
                            sbDetailsLink.AppendLine("<tr>")

                            sbDetailsLink.AppendLine("<td class='TableData' style='color:#0063C7;font-weight:bold;text-align:left;padding:10px;' colspan='4' >" & dr("reqdate") & "</td>")

                            sbDetailsLink.AppendLine("</tr>")
                        End If
                        ' AcName groups consecutive rows under one procedure heading, and because
                        ' it starts empty for each consultation, the first procedure gets a
                        ' heading unless its name is empty.
                        If dr("PROCNAME") <> AcName Then
                            AcName = dr("PROCNAME")
                            sbDetailsLink.AppendLine("<tr>")

                            sbDetailsLink.AppendLine("<td class='TableData' style='color:#0063C7;font-weight:bold;text-align:left;padding:10px;' colspan='4' >" & HttpUtility.HtmlEncode(Convert.ToString(dr("PROCNAME"))) & "</td>")

                            sbDetailsLink.AppendLine("</tr>")
                        End If
                        cnt += 1
                        sbDetailsLink.AppendLine("<tr>")
                        sbDetailsLink.AppendLine("<td class='TableData'>" & cnt & "</td>")

                        ' StrConv with vbProperCase capitalises each word, so "complete blood
                        ' count" is shown as "Complete Blood Count" before encoding.
                        sbDetailsLink.AppendLine("<td class='TableData' style='text-align:left;'>" & HttpUtility.HtmlEncode(StrConv(dr("Description"), vbProperCase)) & "</td>")
                        sbDetailsLink.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("Remarks"))) & "</td>")
                        sbDetailsLink.AppendLine("</tr>")
                    Next
                    If dtls.Rows.Count > 0 Then

                        sbDetailsLink.AppendLine("</table>")

                    End If
                    ' Free-text investigations from the consultation record are shown in their own
                    ' block after the investigations table.
                    If dtConsult.IPOthrInvestigation.Length > 0 Then
                        sbDetailsLink.AppendLine("<table style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                        sbDetailsLink.AppendLine("<tr>")
                        sbDetailsLink.AppendLine("<td class='TableData' style='width:50%;font-weight:bold;font-size:12px;color:Maroon;border-bottom:1px solid silver;'>Other&nbsp;Investigations&nbsp;:&nbsp;</td>")
                        sbDetailsLink.AppendLine("</tr>")
                        sbDetailsLink.AppendLine("<tr>")
                        sbDetailsLink.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;color:Maroon;'>" & HttpUtility.HtmlEncode(dtConsult.IPOthrInvestigation) & "</td>")
                        sbDetailsLink.AppendLine("</tr>")
                        sbDetailsLink.AppendLine("</table>")
                    End If
                    Dim objMedicineRequest As New IPMedicineRequestBLL()
                    Dim MedicineCnt As Integer = 0
                    Dim dose As Double = 0
                    ' Reset for each consultation so that one with no valid key shows no medicines
                    ' left over from the previous one.
                    medrequest = New DataTable()
                    ' Val reads the leading number of the key, so a zero or non-numeric key skips
                    ' the lookup and leaves the table empty.
                    If Val(drConsults("OPN_KEY")) > 0 Then
                        medrequest = objMedicineRequest.GetMedicineRequest(drConsults("OPN_KEY"), "", False)
                    End If

                    ' The Nothing check also covers a null return from GetMedicineRequest; either
                    ' way, the advice table is skipped.
                    If Not medrequest Is Nothing AndAlso medrequest.Rows.Count > 0 Then
                        sbDetailsLink.AppendLine("<h4 style='background-color: #F8F8F8;color: rgb(27, 25, 27);font-weight: bold;width:100%;float:left;text-align:left;margin:0px;'>ADVICE</h4>")

                        sbDetailsLink.AppendLine("<table class='TableData FS11 TableDataHover' style='width: 100%;'>")
                        sbDetailsLink.AppendLine("<tr>")

                        sbDetailsLink.AppendLine("<td class='TableHead'>Sl#</td>")
                        sbDetailsLink.AppendLine("<td class='TableHead' style='text-align:left;'>Medicine</td>")
                        sbDetailsLink.AppendLine("<td class='TableHead'>Dosage</td>")
                        sbDetailsLink.AppendLine("<td class='TableHead'>Days</td>")
                        sbDetailsLink.AppendLine("<td class='TableHead'>Qty</td>")
                        sbDetailsLink.AppendLine("<td class='TableHead'>Status</td>")
                        sbDetailsLink.AppendLine("</tr>")

                        MedicineCnt = 0
                        reqdate = Nothing
                        For Each DRow As DataRow In medrequest.Rows

                            ' reqdate is reset above, so the medicine table starts with its own
                            ' date row.
                            If DRow("reqdate") <> reqdate Then
                                reqdate = DRow("reqdate")
                                sbDetailsLink.AppendLine("<tr>")

                                sbDetailsLink.AppendLine("<td class='TableData' style='color:#0063C7;font-weight:bold;text-align:left;padding:10px;' colspan='4' >" & DRow("reqdate") & "</td>")

                                sbDetailsLink.AppendLine("</tr>")
                            End If
                            MedicineCnt += 1
                            If Not IsDBNull(DRow("Dosage")) Then
                                ' Val keeps only the leading number, so "1.5 tab" becomes 1.5, and
                                ' text with no leading digits becomes 0, the same as a null
                                ' dosage.
                                dose = Val(DRow("Dosage"))
                            Else
                                dose = 0
                            End If

                            sbDetailsLink.AppendLine("<tr>")

                            sbDetailsLink.AppendLine("<td class='TableData'>" & MedicineCnt & "</td>")
                            ' Each medicine shows its generic name with the medicine name in
                            ' parentheses, both proper-cased and HTML-encoded.
                            sbDetailsLink.AppendLine("<td class='TableData' style='text-align:left;'>" & HttpUtility.HtmlEncode(StrConv(DRow("GenericName"), vbProperCase)) & " (" & HttpUtility.HtmlEncode(StrConv(DRow("MedicineName"), vbProperCase)) & ")</td>")
                            sbDetailsLink.AppendLine("<td class='TableData' style='text-align:center'>" & dose & " </td>")
                            ' Period type T with a period of 0 shows only the period description;
                            ' otherwise count and description are joined, so a period of 5 with
                            ' description Days shows "5 Days".
                            If (Not IsDBNull(DRow("PeriodType")) AndAlso DRow("PeriodType") = "T") And Not IsDBNull(DRow("Period")) AndAlso DRow("Period") = 0 Then

                                sbDetailsLink.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(DRow("PeriodTypeDesc"))) & "</td>")
                            Else
                                sbDetailsLink.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(DRow("Period"))) & " " & HttpUtility.HtmlEncode(Convert.ToString(DRow("PeriodTypeDesc"))) & "</td>")

                            End If


                            ' A null quantity is shown as an empty cell.
                            sbDetailsLink.AppendLine("<td class='TableData' style='text-align:center'>" & IIf(IsDBNull(DRow("Total_Qty")), "", DRow("Total_Qty")) & "</td>")
                            sbDetailsLink.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(DRow("Remarks"))) & "</td>")
                            sbDetailsLink.AppendLine("</tr>")


                        Next

                        sbDetailsLink.AppendLine("</table>")

                    End If
                    ' Trimming means advice made only of spaces counts as empty, and no block is
                    ' written.
                    If dtConsult.IPOthrAdvice.Trim.Length > 0 Then
                        sbDetailsLink.AppendLine("<table style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                        sbDetailsLink.AppendLine("<tr>")
                        sbDetailsLink.AppendLine("<td class='TableData' style='width:50%;font-weight:bold;font-size:12px;color:Maroon;background-color:rgb(250, 250, 250);text-align:left;border-bottom:1px solid silver;'>Other&nbsp;Advices&nbsp;</td>")
                        sbDetailsLink.AppendLine("</tr>")
                        sbDetailsLink.AppendLine("<tr>")
                        sbDetailsLink.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;color:Maroon;'>" & HttpUtility.HtmlEncode(dtConsult.IPOthrAdvice.Trim) & "</td>")
                        sbDetailsLink.AppendLine("</tr>")
                        sbDetailsLink.AppendLine("</table>")
                    End If

                Next


            End If
            sbDetailsLink.AppendLine(" </div>")
            ' Replace inserts all consultation blocks at every [DetailsLink] marker in the
            ' template.
            pname = pname.Replace("[DetailsLink]", sbDetailsLink.ToString())

            ' The div is assigned only after the whole string is built, so a failure partway
            ' leaves it untouched.
            PatientRecordDiv.InnerHtml = pname
        Catch ex As Exception
            ' The exception is logged with the method name and the raw request URL and then
            ' swallowed, so the caller never sees the failure.
            Call GF.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


End Class
