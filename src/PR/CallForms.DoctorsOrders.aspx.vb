Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Data
Imports System.Text
Imports System.IO

Partial Class PR_CallFroms
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the doctor's-orders report. It loads the DoctorsOrders.htm template, then walks each
    ''' admission visit and appends that visit's investigations, other-investigations note, medicine
    ''' advice and other-advice note to one HTML string, which replaces [DetailsLink]. Any exception
    ''' is logged and not rethrown.
    ''' </summary>
    Public Sub LoadPrimaryDetails()
        Dim objGen As New GenFunction
        Dim sResult As String
        Try
            Dim dtPrescription As DataTable
            Dim i As Integer
            Dim sPatientInfo As String
            Dim sDesc As String
            Dim strPath As String
            Dim dtReqDate As Date
            Dim dtReqDatePrev As Date

            dtPrescription = New DataTable

            sResult = ""
            sDesc = ""
            sPatientInfo = ""
            ' The template is read from the Html folder under the application root. If the file is
            ' missing, OpenText throws and the handler at the end logs it.
            strPath = Server.MapPath("~") & "\Html\"
            Dim fSB1 As New FileInfo(strPath & "DoctorsOrders.htm")

            Dim tr1 As StreamReader
            tr1 = fSB1.OpenText
            ' The whole template is HTML-decoded once, before any substitution. Text inserted
            ' afterwards is not decoded again.
            sResult = Server.HtmlDecode(tr1.ReadToEnd())
            tr1.Close()
            sPatientInfo = GenerateIpPatientInfo("")
            sResult = sResult.Replace("[tableIPPatientInfo]", sPatientInfo)

            objGen.HospitalInformation(sResult, "")

            Dim objIPConsultBLL As New IPConsultBLL
            Dim dtPatientEMR As New DataTable
            Dim sHx As New StringBuilder
            Dim dtViewVisits As New DataView
            Dim Pageindex As Double = 0

            ' SLNO is optional. Len gives 0 for a missing value, so Pageindex stays 0. Val reads
            ' only a leading number, so "2" gives 2 and non-numeric text gives 0.
            If Len(Request("SLNO")) > 0 Then
                Pageindex = Val(Request("SLNO"))
            End If
            ' IP_NO is required. If the parameter is missing, ToString throws, the handler logs it
            ' and no report is rendered.
            dtPatientEMR = objIPConsultBLL.EMR_IPAdmitList(Request("IP_NO").ToString, "", "", Pageindex)
            ' CopyToDataTable throws on an empty row set, so it runs only when rows exist. The
            ' copy puts the newest visit first, and the loop below prints visits in that order.
            If dtPatientEMR.Rows.Count > 0 Then dtPatientEMR = dtPatientEMR.Select("", "VSD_DATE desc").CopyToDataTable
            dtViewVisits = dtPatientEMR.DefaultView
            dtViewVisits.Sort = "VSD_DATE desc"

            sHx.AppendLine("<div  style=''>")

            If dtPatientEMR.Rows.Count > 0 Then
                For Each drFilter As DataRow In dtPatientEMR.Rows
                    ' IsAdded is fresh for every visit. It makes the visit heading (visit date and
                    ' doctor) print once, before whichever section comes first. A visit with no
                    ' investigations, notes or medicines adds nothing to the output.
                    Dim IsAdded As Boolean = False
                    Dim oIPInvestigationBLL As New IPInvestigationBLL

                    Dim dt As New DataTable
                    Dim sTempProc As String = ""
                    Dim sInvRemark As String = ""
                    ' Investigations are loaded for this visit's OPN_KEY, covering every
                    ' investigation type and filtered by the DoCode query value.
                    dt = oIPInvestigationBLL.LoadInvestigationsDisplay(drFilter("OPN_KEY"), InvestigationDto.InvestigationType.All, Nothing, Nothing, Nothing, Request("DoCode"))
                    If dt.Rows.Count > 0 Then

                        ' The other-investigations note is taken from the first returned row only.
                        ' It is printed after the investigations table.
                        sInvRemark = IIf(IsDBNull(dt.Rows(0)("OTHRINVESTIGATION")), "", dt.Rows(0)("OTHRINVESTIGATION"))
                        If IsAdded = False Then
                            sHx.AppendLine("<div style='float:left;width:100%;margin-bottom:10px;'>")
                            sHx.AppendLine("<table width='100%' border='0' class='SlipClass' align='left' cellspacing='0' cellpadding='5' style='Margin-bottom:0px;'><tr>")
                            sHx.AppendLine("<td style='text-align:left;width:40%;font-weight:bold;font-size:12px;border-bottom:1px dashed  gray;color:#0063C7;'>" & objGen.GetDateString(drFilter("VSD_DATE"), "dd/MM/yyyy") & "</td>")
                            sHx.AppendLine("<td style='text-align:left;width:40%;font-weight:bold;font-size:12px;border-bottom:1px dashed  gray;color:#0063C7;'>" & "Dr. " + drFilter("DOC_NAME") & "</td>")
                            sHx.AppendLine("</tr></table>")
                            sHx.AppendLine("</div>")
                            sHx.AppendLine("<br>")
                            IsAdded = True
                        End If
                        sHx.AppendLine("<h4 style='background-color: #F8F8F8;color: rgb(27, 25, 27);font-weight: bold;width:100%;float:left;text-align:left;margin:0px;'>" & "INVESTIGATIONS" & "</h4>")
                        sHx.AppendLine("<table  class='TableData FS11 TableDataHover' style='width:100%;'>")
                        sHx.AppendLine("<tr>")
                        sHx.AppendLine("<th class='TableHead' align='left' style='width:5px;'>" & "Sl#" & "</th>")
                        sHx.AppendLine("<th class='TableHead' align='left;'  style='text-align:left;' >" & "Description" & "</th>")
                        sHx.AppendLine("<th class='TableHead' align='left' style='' >" & "Remarks" & "</th>")
                        sHx.AppendLine("</tr>")
                        ' The serial number and date grouping restart for each visit. Assigning
                        ' Nothing to a Date gives its default value, so the first row with a
                        ' converted date normally opens a date heading.
                        i = 0
                        dtReqDatePrev = Nothing
                    End If
                    ' Rows are ordered by procedure group, then newest request first. A date
                    ' heading is therefore written each time the date changes between consecutive
                    ' rows, not once per date. For example, LAB 10:00, LAB 09:00, then X-RAY 10:00
                    ' gives three date headings.
                    For Each dr As DataRow In dt.Select("", "PROCNAME Asc,REQDATE desc")
                        ' When ReqDate is null, dtReqDate is not reassigned and keeps the last
                        ' converted value, possibly from an earlier row or visit. That row then
                        ' usually falls under the previous heading.
                        If Not IsDBNull(dr("ReqDate")) Then
                            objGen.ConvertToDate(dr("ReqDate"), dtReqDate, "dd/MM/yyyy hh:mm:ss tt")
                        End If
                        If dtReqDate <> dtReqDatePrev Then
                            dtReqDatePrev = dtReqDate
                            sHx.AppendLine("<tr>")
                            If Not IsDBNull(dr("ReqDate")) Then
                                sHx.AppendLine("<td class='TableData' style='font-weight:bold;text-align:left;padding:10px;' colspan='4' ><u>" & objGen.GetDateString(dr("ReqDate"), "dd/MM/yyyy hh:mm:ss tt") & "</u></td>")
                            Else
                                ' Four quotes in a VB literal make one double-quote character.
                                ' That character is the heading text for a row whose request date
                                ' is null.
                                sHx.AppendLine("<td class='TableData' style='font-weight:bold;text-align:left;padding:10px;' colspan='4' ><u>" & """" & "</u></td>")
                            End If
                            sHx.AppendLine("</tr>")
                        End If

                        ' A group heading is written whenever PROCNAME differs from the previous
                        ' row, and sTempProc starts empty for each visit. Only PROCEDURE and
                        ' TREATMENT are relabelled; any other name prints as stored.
                        If dr("PROCNAME") <> sTempProc Then
                            sTempProc = dr("PROCNAME")
                            sHx.AppendLine("<tr>")
                            If dr("PROCNAME") = "PROCEDURE" Then
                                sDesc = "INVESTIGATIVE PROCEDURE"
                            ElseIf dr("PROCNAME") = "TREATMENT" Then
                                sDesc = "TREATMENT PROCEDURE"
                            Else
                                sDesc = dr("PROCNAME")
                            End If
                            sHx.AppendLine("<td class='TableData' style='color:#0063C7;font-weight:bold;text-align:left;padding:5px;' colspan='4' >" & sDesc & "</td>")
                            sHx.AppendLine("</tr>")
                        End If

                        ' i is not reset at group headings, so numbering runs through the whole
                        ' visit. For example, three lab rows followed by two procedures are
                        ' numbered 1 to 5.
                        i += 1
                        sHx.AppendLine("<tr>")

                        sHx.AppendLine("<td class='TableData'>" & i & "</td>")
                        ' StrConv in proper case turns "BLOOD SUGAR" into "Blood Sugar".
                        sHx.AppendLine("<td class='TableData' style='text-align:left;'>" & StrConv(dr("Description"), VbStrConv.ProperCase) & "</td>")

                        ' Convert.ToString turns a null remark into an empty string before
                        ' HtmlEncode runs.
                        sHx.AppendLine("<td style='word-break: break-word;' class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("Remarks"))) & "</td>")
                        sHx.AppendLine("</tr>")

                    Next
                    ' The table is closed under the same row-count condition that opened it, so a
                    ' visit without investigation rows leaves no unmatched closing tag.
                    If dt.Rows.Count > 0 Then
                        sHx.AppendLine("</table>")
                    End If
                    ' sInvRemark is declared inside the loop, so only this visit's note can appear
                    ' here, and an empty note adds nothing.
                    If sInvRemark.Length > 0 Then
                        If IsAdded = False Then
                            sHx.AppendLine("<div style='float:left;width:100%;margin-bottom:10px;'>")
                            sHx.AppendLine("<table width='100%' border='0' class='' align='left' cellspacing='0' cellpadding='5' style='Margin-bottom:0px;'><tr>")
                            sHx.AppendLine("<td style='text-align:left;width:40%;font-weight:bold;font-size:12px;border-bottom:1px dashed  gray;color:#0063C7;'>" & objGen.GetDateString(drFilter("VSD_DATE"), "dd/MM/yyyy") & "</td>")
                            sHx.AppendLine("<td style='text-align:left;width:40%;font-weight:bold;font-size:12px;border-bottom:1px dashed  gray;color:#0063C7;'>" & "Dr. " + drFilter("DOC_NAME") & "</td>")
                            sHx.AppendLine("</tr></table>")
                            sHx.AppendLine("</div>")
                            sHx.AppendLine("<br>")
                            IsAdded = True
                        End If
                        sHx.AppendLine("<table style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                        sHx.AppendLine("<tr>")
                        sHx.AppendLine("<td class='TableData' style='width:50%;font-weight:bold;font-size:12px;color:Maroon;border-bottom:1px solid silver;text-align: left;'>" & "Other&nbsp;Investigations&nbsp;:&nbsp;" & "</td>")
                        sHx.AppendLine("</tr>")
                        sHx.AppendLine("<tr>")
                        sHx.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;color:Maroon;word-break: break-word;'>" & HttpUtility.HtmlEncode(sInvRemark) & "</td>")
                        sHx.AppendLine("</tr>")
                        sHx.AppendLine("</table>")
                    End If
                    Dim oIPMedicineRequestBLL As New IPMedicineRequestBLL
                    Dim oIPPrescriptionBLL As New IPPrescriptionBLL
                    Dim Count As Integer = 0
                    Dim iDosage As Double = 0
                    Dim sStatus As String = ""
                    Dim dtMultiDosage As New DataTable
                    Dim sAdvice As String = ""

                    dtPrescription = New DataTable
                    ' Medicines and multi-dosage rows are fetched only when OPN_KEY evaluates to a
                    ' positive number. Otherwise dtPrescription stays an empty table and both
                    ' advice sections are skipped.
                    If Val(drFilter("OPN_KEY")) > 0 Then
                        dtPrescription = oIPMedicineRequestBLL.GetMedicineRequestDisplay(drFilter("OPN_KEY"), "", False)
                        dtMultiDosage = oIPPrescriptionBLL.LoadMultiDosage(drFilter("OPN_KEY"), Request("IP_NO"))
                        If dtPrescription.Rows.Count > 0 Then
                            ' After this sort, Rows(0) is the latest request, and it supplies the
                            ' free-text advice read below.
                            dtPrescription = dtPrescription.Select("", "REQDATE desc").CopyToDataTable
                        End If

                    End If

                    ' Advice
                    If dtPrescription IsNot Nothing Then

                        If dtPrescription.Rows.Count > 0 Then
                            If IsDBNull(dtPrescription.Rows(0)("ADVICE")) Then
                                sAdvice = ""
                            Else
                                sAdvice = dtPrescription.Rows(0)("ADVICE")
                            End If

                            If IsAdded = False Then
                                sHx.AppendLine("<div style='float:left;width:100%;margin-bottom:10px;'>")
                                sHx.AppendLine("<table width='100%' border='0' class='SlipClass' align='left' cellspacing='0' cellpadding='5' style='Margin-bottom:0px;'><tr>")
                                sHx.AppendLine("<td style='text-align:left;width:40%;font-weight:bold;font-size:12px;border-bottom:1px dashed  gray;color:#0063C7;'>" & objGen.GetDateString(drFilter("VSD_DATE"), "dd/MM/yyyy") & "</td>")
                                sHx.AppendLine("<td style='text-align:left;width:40%;font-weight:bold;font-size:12px;border-bottom:1px dashed  gray;color:#0063C7;'>" & "Dr. " + drFilter("DOC_NAME") & "</td>")
                                sHx.AppendLine("</tr></table>")
                                sHx.AppendLine("</div>")
                                sHx.AppendLine("<br>")
                                IsAdded = True
                            End If
                            sHx.AppendLine("<h4 style='background-color: #F8F8F8;color: rgb(27, 25, 27);font-weight: bold;width:100%;float:left;text-align:left;margin:0px;'>" & "ADVICE" & "</h4>")
                            sHx.AppendLine("<table class='TableData FS11 TableDataHover' style='width: 100%;'>")
                            sHx.AppendLine("<tr>")
                            sHx.AppendLine("<td class='TableHead'>" & "Sl#" & "</td>")
                            sHx.AppendLine("<td class='TableHead' style='text-align:left;'>" & "Medicine" & "</td>")
                            sHx.AppendLine("<td class='TableHead'>" & "Dosage" & "</td>")
                            sHx.AppendLine("<td class='TableHead'>" & "Frequency" & "</td>")
                            sHx.AppendLine("<td class='TableHead' style='text-align:left;'>" & "Route" & "</td>")
                            sHx.AppendLine("<td class='TableHead' style='text-align:left;'>" & "Period" & "</td>")
                            sHx.AppendLine("<td class='TableHead' style='text-align:left;'>" & "Remarks" & "</td>")
                            sHx.AppendLine("<td class='TableHead' title='Total Quantity'>" & "Tot Qty" & "</td>")
                            sHx.AppendLine("<td class='TableHead'>" & "Status" & "</td>")
                            sHx.AppendLine("</tr>")
                            ' Count and date grouping restart for each visit. These rows are
                            ' sorted by request time only, so consecutive rows with the same
                            ' request time share one heading.
                            Count = 0
                            dtReqDatePrev = Nothing
                            For Each dr As DataRow In dtPrescription.Select("", "REQDATE desc")
                                If Not IsDBNull(dr("ReqDate")) Then
                                    objGen.ConvertToDate(dr("ReqDate"), dtReqDate, "dd/MM/yyyy hh:mm:ss tt")
                                End If
                                If dtReqDate <> dtReqDatePrev Then
                                    dtReqDatePrev = dtReqDate
                                    sHx.AppendLine("<tr>")
                                    If Not IsDBNull(dr("ReqDate")) Then
                                        sHx.AppendLine("<td class='TableData' style='font-weight:bold;text-align:left;padding:10px;' colspan='6' ><u>" & objGen.GetDateString(dr("ReqDate"), "dd/MM/yyyy hh:mm:ss tt") & "</u></td>")
                                    Else
                                        sHx.AppendLine("<td class='TableData' style='font-weight:bold;text-align:left;padding:10px;' colspan='6' ><u>" & """" & "</u></td>")
                                    End If
                                    sHx.AppendLine("</tr>")
                                End If
                                Count += 1

                                ' Val reads the leading number, so "2.5 ml" gives 2.5. Text
                                ' without leading digits gives 0, and so does a null value.
                                If Not IsDBNull(dr("Dosage")) Then
                                    iDosage = Val(dr("Dosage"))
                                Else
                                    iDosage = 0
                                End If

                                sHx.AppendLine("<tr>")
                                sHx.AppendLine("<td class='TableData'>" & Count & "</td>")
                                ' The medicine prints as generic name, then brand in brackets,
                                ' both in proper case. For example, PARACETAMOL and DOLO give
                                ' "Paracetamol (Dolo)".
                                sHx.AppendLine("<td class='TableData' style='text-align:left;'>" & StrConv(dr("GenericName"), VbStrConv.ProperCase) & " (" & StrConv(dr("MedicineName"), VbStrConv.ProperCase) & ")" & "</td>")
                                ' Only the exact lowercase string "true" switches to the
                                ' multi-frequency layout. Any other value uses the single Dosage
                                ' and Frequency columns.
                                If dr("MultipleFreq") = "true" Then
                                    Dim sMultiFreq As String = ""
                                    Dim sMultiDose As String = ""
                                    Dim bBlank As Boolean = True
                                    ' Matching rows are found by ItemCode in this visit's
                                    ' multi-dosage table. Each one adds a line made of the
                                    ' description, a space, then period and period type with no
                                    ' space, for example "Morning 5D".
                                    For Each dr1 As DataRow In dtMultiDosage.Select("ItemCode='" & dr("ItemCode") & "'", "")
                                        sMultiFreq = sMultiFreq & dr1("mutidosagedesc") & " " & dr1("period") & dr1("periodtype") & "</br>  "
                                        sMultiDose = sMultiDose & dr1("dose") & "</br>  "
                                        ' bBlank stays True only if every matching row has a dose
                                        ' above 0. Doses "1" and "2" print both lines. If any dose
                                        ' is 0 or empty, the single iDosage prints instead. With
                                        ' no matching rows the dose cell is empty.
                                        If Val(dr1("dose")) <= 0 Then
                                            bBlank = False
                                        End If
                                    Next
                                    If bBlank = True Then
                                        sHx.AppendLine("<td class='TableData' style='text-align:center'>" & sMultiDose & " </td>")
                                    Else

                                        sHx.AppendLine("<td class='TableData' style='text-align:center'>" & iDosage & " </td>")
                                    End If
                                    sHx.AppendLine("<td class='TableData'>" & sMultiFreq & "</td>")
                                Else

                                    sHx.AppendLine("<td class='TableData' style='text-align:center'>" & iDosage & " </td>")
                                    sHx.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("Frequency")), "", dr("Frequency")) & "</td>")

                                End If
                                sHx.AppendLine("<td class='TableData' style='text-align:left;'>" & IIf(IsDBNull(dr("Route")), "", dr("Route")) & "</td>")
                                ' When PeriodType is "T" and Period is 0, only the period-type
                                ' description prints. Otherwise the period and description are
                                ' joined with a space, so 5 and "Days" give "5 Days".
                                If Not IsDBNull(dr("PeriodType")) AndAlso dr("PeriodType") = "T" And Not IsDBNull(dr("Period")) AndAlso dr("Period") = 0 Then
                                    sHx.AppendLine("<td class='TableData' style='text-align:left;'>" & IIf(IsDBNull(dr("PeriodTypeDesc")), "", dr("PeriodTypeDesc")) & "</td>")
                                Else
                                    sHx.AppendLine("<td class='TableData' style='text-align:left;'>" & IIf(IsDBNull(dr("Period")), "", dr("Period")) & " " & IIf(IsDBNull(dr("PeriodTypeDesc")), "", dr("PeriodTypeDesc")) & "</td>")

                                End If
                                sHx.AppendLine("<td class='TableData' style='text-align:left;'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("Remarks"))) & "</td>")
                                sHx.AppendLine("<td class='TableData' style='text-align:Right'>" & IIf(IsDBNull(dr("Total_Qty")), "", dr("Total_Qty")) & "</td>")
                                ' ADV_STATUS codes 1 to 5 map to the five labels, and any other
                                ' number leaves the Status cell blank.
                                If dr("ADV_STATUS") = 1 Then
                                    sStatus = "Stop"
                                ElseIf dr("ADV_STATUS") = 2 Then
                                    sStatus = "Continue"
                                ElseIf dr("ADV_STATUS") = 3 Then
                                    sStatus = "Stop After Course"
                                ElseIf dr("ADV_STATUS") = 4 Then
                                    sStatus = "Stat & Continue"
                                ElseIf dr("ADV_STATUS") = 5 Then
                                    sStatus = "Stat"
                                Else
                                    sStatus = ""
                                End If
                                sHx.AppendLine("<td class='TableData'>" & sStatus & "</td>")
                                sHx.AppendLine("</tr>")
                            Next
                            sHx.AppendLine("</table>")
                        End If
                    End If


                    ' sAdvice is reset for each visit and is filled only when that visit has
                    ' prescription rows, so the note follows the same visit's medicine table.
                    ' Advice that is blank after trimming adds nothing.
                    If sAdvice.Trim.Length > 0 Then
                        If IsAdded = False Then
                            sHx.AppendLine("<div style='float:left;width:100%;margin-bottom:10px;'>")
                            sHx.AppendLine("<table width='100%' border='0' class='SlipClass' align='left' cellspacing='0' cellpadding='5' style='Margin-bottom:0px;'><tr>")
                            sHx.AppendLine("<td style='text-align:left;width:40%;font-weight:bold;font-size:12px;border-bottom:1px dashed  gray;color:#0063C7;'>" & objGen.GetDateString(drFilter("VSD_DATE"), "dd/MM/yyyy") & "</td>")
                            sHx.AppendLine("<td style='text-align:left;width:40%;font-weight:bold;font-size:12px;border-bottom:1px dashed  gray;color:#0063C7;'>" & "Dr. " + drFilter("DOC_NAME") & "</td>")
                            sHx.AppendLine("</tr></table>")
                            sHx.AppendLine("</div>")
                            sHx.AppendLine("<br>")
                            IsAdded = True
                        End If
                        sHx.AppendLine("<table style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                        sHx.AppendLine("<tr>")
                        sHx.AppendLine("<td class='TableData' style='width:50%;font-weight:bold;font-size:12px;color:Maroon;background-color:rgb(250, 250, 250);text-align:left;border-bottom:1px solid silver;'>" & "Other&nbsp;Advice :&nbsp;" & "</td>")
                        sHx.AppendLine("</tr>")
                        sHx.AppendLine("<tr>")
                        sHx.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;color:Maroon;word-break: break-word;'>" & HttpUtility.HtmlEncode(sAdvice.Trim) & "</td>")
                        sHx.AppendLine("</tr>")
                        sHx.AppendLine("</table>")
                    End If
                Next
            End If
            ' This closes the wrapper opened before the loop, and the whole block replaces
            ' [DetailsLink] in one call.
            sHx.AppendLine(" </div>")
            sResult = sResult.Replace("[DetailsLink]", sHx.ToString())
            ' PatientRecordDiv is assigned only when every earlier step succeeded. After an
            ' exception it keeps its previous content.
            PatientRecordDiv.InnerHtml = sResult

        Catch ex As Exception
            ' The log entry holds the method name, the exception message and the raw request URL.
            objGen.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub


End Class
