' Builds two read-only HTML reports for the inpatient named by the IP_NO request value: a pain
' assessment table and a blood sugar chart. Each method reads the shared AssessmentCommon.htm
' template from the site's Html folder and fills its placeholders with generated markup:
' [Title_Head], [tableIPPatientInfo], [AdditionalInfo] and [DetailsLink]. It then assigns the
' whole page to PatientRecordDiv.InnerHtml. Both methods follow the same order: title, patient
' info, hospital info, a demographic strip, then a detail table from InPatientBLL. Any exception
' is logged and swallowed before the final assignment, so the div keeps its previous content.
#Region " Imports  "

Imports Microsoft.VisualBasic
Imports System.Web.UI

Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data.SqlClient
Imports System.Web.HttpContext
#End Region

Partial Class PR_CallFroms

    Inherits System.Web.UI.Page

#Region "Load PainAssessment"
    ''' <summary>
    ''' Renders the pain assessment report as one table row per assessment record, ordered by
    ''' pan_cnt. Each row also makes its own call to fetch the medicines given as the intervention.
    ''' For n assessment rows this means n medicine queries on top of the header and detail queries.
    ''' </summary>
    Public Sub LoadPainAssessment()
        Try
            Dim bll As New InPatientBLL()

            Dim dtHead As New DataTable
            Dim comSource As System.Text.StringBuilder = New System.Text.StringBuilder()

            Dim genFun As GenFunction = New GenFunction()
            Dim strSource As String = ""
            ' MapPath("~") gives the application's physical root. If the template file is missing,
            ' OpenText throws, the catch block logs it, and nothing is rendered.
            Dim sPath As String = Server.MapPath("~") + "\Html\"
            Dim fiSource As New FileInfo(sPath & "AssessmentCommon.htm")
            Dim hist As StreamReader = fiSource.OpenText()
            ' The template text is HTML-decoded before the placeholders are replaced. Any
            ' entity-encoded markup in the file therefore arrives here as real tags.
            strSource = Server.HtmlDecode(hist.ReadToEnd())
            hist.Close()

            'Label Information
            Dim strHeader As String = " <table width='100%' border='0' class='HeadStyle' align='center' cellspacing='0' cellpadding='0'><tr>"
            strHeader = strHeader & "  <td class='HeadStyle' style='text-align: center;' width='92%'>"
            strHeader = strHeader & "  <strong>Pain Assessment</strong> </td></tr></table>"
            ' String.Replace swaps every occurrence of the placeholder. If the template lacks it,
            ' the text is left unchanged and no error is raised.
            strSource = strSource.Replace("[Title_Head]", strHeader)

            'Patient Information
            strHeader = GenerateIpPatientInfo("")

            strSource = strSource.Replace("[tableIPPatientInfo]", strHeader)

            'Hospital Information
            genFun.HospitalInformation(strSource, "")

            'Additional Info

            Dim AdditionalInfo As String

            ' Only the first row of this result is read. The raw IP_NO value is passed here
            ' untrimmed, while the clinical query below trims it.
            dtHead = bll.GetInPatientADDITIONALInfo(Request("IP_NO"))
            AdditionalInfo = ""

            ' Each of the five fields is added only when it is non-null and not blank after
            ' trimming. Its value is HTML-encoded and followed by a " | " separator, so the strip
            ' shows only the fields that have data.
            If dtHead.Rows.Count > 0 Then

                If Not IsDBNull(dtHead.Rows(0)("BloodGroup")) Then
                    If dtHead.Rows(0)("BloodGroup").ToString.Trim.Length > 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>Blood Group : " + Server.HtmlEncode(dtHead.Rows(0)("BloodGroup").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtHead.Rows(0)("Nationality")) Then
                    If dtHead.Rows(0)("Nationality").ToString.Trim.Length > 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>Nationality : " + Server.HtmlEncode(dtHead.Rows(0)("Nationality").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtHead.Rows(0)("MaritalStatus")) Then
                    If dtHead.Rows(0)("MaritalStatus").ToString.Trim.Length > 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>Marital Status : " + Server.HtmlEncode(dtHead.Rows(0)("MaritalStatus").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtHead.Rows(0)("Religion")) Then
                    If dtHead.Rows(0)("Religion").ToString.Trim.Length > 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>Religion : " + Server.HtmlEncode(dtHead.Rows(0)("Religion").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtHead.Rows(0)("Doctor")) Then
                    If dtHead.Rows(0)("Doctor").ToString.Trim.Length > 0 Then
                        ' The consultant entry uses its own colour so it stands out from the navy
                        ' demographic fields.
                        AdditionalInfo += "<span style='color:#C71585;'>Consultant : " + Server.HtmlEncode(dtHead.Rows(0)("Doctor").ToString()) + "</span> | "
                    End If
                End If

                ' Removes the trailing separator. For example, "...O+</span> | " trims to
                ' "...O+</span> |", and the next line drops the "|", leaving a harmless trailing
                ' space. An empty string passes through unchanged because Right returns "".
                AdditionalInfo = AdditionalInfo.Trim
                If Strings.Right(AdditionalInfo, 1) = "|" Then AdditionalInfo = Strings.Left(AdditionalInfo, Strings.Len(AdditionalInfo) - 1)

            End If

            ' Both branches open the same wrapper div. Only the [AdditionalInfo] replacement
            ' differs, and the div is closed at the end whether or not a table follows.
            If AdditionalInfo.Trim.Length > 0 Then
                strSource = strSource.Replace("[AdditionalInfo]", AdditionalInfo)
                comSource.AppendLine("<div  style=''>")
            Else
                strSource = strSource.Replace("[AdditionalInfo]", "")
                comSource.AppendLine("<div  style=''>")
            End If


            'Clinical Details

            Dim bllClinical As New InPatientBLL()
            Dim dtClinical As New DataTable()
            Dim dvClinical As New DataView()
            Dim dvInter As New DataView()
            ' Trim is called on the request value, so a missing IP_NO raises a null reference
            ' here. The catch block handles it, and the page gets no report.
            dtClinical = bllClinical.GetIPpainAssessment(Request("IP_NO").Trim().ToString())

            ' When there are no assessment rows, no table is written, and [DetailsLink] receives
            ' only the empty wrapper div.
            If dtClinical.Rows.Count > 0 Then

                ' The header defines ten columns. Every data row below must append exactly ten
                ' cells in this same order, or the columns will misalign.
                comSource.AppendLine("<table cellpadding='2px' cellspacing=0 class='TableData' style='width:100%;'>")
                comSource.AppendLine("<tr>")
                comSource.AppendLine("<th class='TableHead' align='left' style='width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:1px solid silver;color:navy;'>Sl#</th>")
                comSource.AppendLine("<th class='TableHead' align='left;'  style='text-align:left;background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Date</th>")
                comSource.AppendLine("<th class='TableHead' align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Time</th>")
                comSource.AppendLine("<th class='TableHead' align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Pain Score</th>")
                comSource.AppendLine("<th class='TableHead' align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Intervantion PO/IV</th>")
                comSource.AppendLine("<th class='TableHead' align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Post Intervention Date</th>")
                comSource.AppendLine("<th class='TableHead' align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Post Intervention Time</th>")

                comSource.AppendLine("<th class='TableHead' align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Post Intervention PainScore</th>")

                comSource.AppendLine("<th class='TableHead' align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Complication</th>")
                comSource.AppendLine("<th class='TableHead' align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >User</th>")


                comSource.AppendLine("</tr>")

                dvClinical = dtClinical.DefaultView
                ' Sorting the view and then calling ToTable copies the rows in sorted order. This
                ' makes the loop follow pan_cnt ascending rather than the order the query
                ' returned.
                dvClinical.Sort = "pan_cnt asc"
                ' slno is a display counter that restarts at 1 for each report. It is unrelated to
                ' any database key.
                Dim slno = 0
                Dim painSlno = 0
                Dim painCnt = 0
                For Each dr As DataRow In dvClinical.ToTable().Rows

                    slno = slno + 1
                    ' pan_slno and pan_cnt identify the assessment whose medicines are fetched for
                    ' this row's intervention cell.
                    painSlno = dr("pan_slno")
                    painCnt = dr("pan_cnt")
                    Dim medicines = ""
                    comSource.AppendLine("<tr>")
                    comSource.AppendLine("<td class='TableData' style='border-right:1px solid silver;border-left:1px solid silver;'>" & slno & "</td>")
                    ' The date and time cells both come from pad_takendate, formatted separately
                    ' as day/month/year and 12-hour clock with AM/PM.
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px solid silver;'>" & genFun.GetDateString(dr("pad_takendate"), "dd/MM/yyyy") & "</td>")
                    comSource.AppendLine("<td class='TableData' nowrap style='text-align:left;border-right:1px solid silver;'>" & genFun.GetDateString(dr("pad_takendate"), "hh:mm tt") & "</td>")

                    ' pan_PainScore is converted to text and encoded. A DBNull value becomes an
                    ' empty string, so a missing score shows as an empty cell.
                    comSource.AppendLine("<td class='TableData' style='text-align:center;border-right:1px solid silver;'>" & Server.HtmlEncode(dr("pan_PainScore").ToString()) & "</td>")
                    Dim dtMed As New DataTable()
                    ' Medicine lookup for this assessment, sorted by description so the list reads
                    ' alphabetically.
                    dtMed = bllClinical.GetIPpainMedicines(painSlno, painCnt)
                    dvInter = dtMed.DefaultView
                    dvInter.Sort = "ITC_DESC asc"
                    ' Joins the encoded medicine names with ", " and trims the tail. For example,
                    ' "A, B, " becomes "A, B," after Trim and "A, B" after the comma is cut. With
                    ' no medicines, the cell shows "--".
                    If dtMed.Rows.Count > 0 Then
                        For Each dr1 As DataRow In dvInter.ToTable().Rows
                            medicines = medicines & Server.HtmlEncode(dr1("ITC_DESC").ToString()) & ", "
                        Next

                        medicines = medicines.Trim()
                        If Strings.Right(medicines, 1) = "," Then
                            medicines = Strings.Left(medicines, Strings.Len(medicines) - 1)
                        End If
                    Else
                        medicines = "--"
                    End If
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px solid silver;'>" & medicines & "</td>")
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px solid silver;'>")
                    ' Post-intervention date and time are written only when
                    ' pad_takentimeIntervention is present. Otherwise both cells stay empty, and
                    ' the row still has its full ten cells.
                    If Not IsDBNull(dr("pad_takentimeIntervention")) Then
                        comSource.AppendLine(Format(dr("pad_takentimeIntervention"), "dd/MM/yyyy"))
                    End If
                    comSource.AppendLine("</td>")
                    comSource.AppendLine("<td class='TableData' nowrap style='text-align:left;border-right:1px solid silver;'>")
                    If Not IsDBNull(dr("pad_takentimeIntervention")) Then
                        comSource.AppendLine(Format(dr("pad_takentimeIntervention"), "hh:mm tt"))
                    End If
                    comSource.AppendLine("</td>")
                    ' DBNull.ToString yields an empty string, so a missing post-intervention
                    ' score, complication or user shows as a blank cell rather than raising an
                    ' error.
                    comSource.AppendLine("<td class='TableData' style='text-align:center;border-right:1px solid silver;'>" & Server.HtmlEncode(dr("pan_PainScoreIntervention").ToString()) & "</td>")
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px solid silver;'>" & Server.HtmlEncode(dr("pac_complication").ToString()) & "</td>")
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px solid silver;'>" & Server.HtmlEncode(dr("USC_NAME").ToString()) & "</td>")

                    comSource.AppendLine("</tr>")
                Next
                comSource.AppendLine("</table>")
            End If

            comSource.AppendLine("</div>")

            ' The finished table replaces [DetailsLink]. The whole page is then set as raw
            ' InnerHtml, which relies on each database value having been HTML-encoded as it was
            ' inserted above.
            strSource = strSource.Replace("[DetailsLink]", comSource.ToString())
            PatientRecordDiv.InnerHtml = strSource


        Catch ex As Exception
            ' Logs the method name, message and requested URL, then ends without rethrowing. The
            ' user sees no error, and PatientRecordDiv is not assigned.
            Dim gn As New GenFunction()
            gn.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub
#End Region

#Region "Load BloodSugarChart"

    ''' <summary>
    ''' Renders the blood sugar chart using the same template flow as LoadPainAssessment. Rows are
    ''' ordered newest first, a date that repeats the row above is shown as a ditto mark, and
    ''' insulin type and dose come straight from each row with no extra lookup.
    ''' </summary>
    Public Sub LoadBloodSugarChart()
        Try
            Dim bll As New InPatientBLL()

            Dim dtHead As New DataTable
            Dim comSource As System.Text.StringBuilder = New System.Text.StringBuilder()

            Dim genFun As GenFunction = New GenFunction()
            Dim strSource As String = ""
            Dim sPath As String = Server.MapPath("~") + "\Html\"
            Dim fiSource As New FileInfo(sPath & "AssessmentCommon.htm")
            Dim hist As StreamReader = fiSource.OpenText()
            strSource = Server.HtmlDecode(hist.ReadToEnd())
            hist.Close()

            'Label Information
            Dim strHeader As String = " <table width='100%' border='0' class='HeadStyle' align='center' cellspacing='0' cellpadding='0'><tr>"
            strHeader = strHeader & "  <td class='HeadStyle' style='text-align: center;' width='92%'>"
            strHeader = strHeader & "  <strong>Blood Sugar Chart</strong> </td></tr></table>"
            strSource = strSource.Replace("[Title_Head]", strHeader)

            'Patient Information
            strHeader = GenerateIpPatientInfo("")

            strSource = strSource.Replace("[tableIPPatientInfo]", strHeader)

            'Hospital Information
            genFun.HospitalInformation(strSource, "")

            'Additional Info

            Dim AdditionalInfo As String

            dtHead = bll.GetInPatientADDITIONALInfo(Request("IP_NO"))
            AdditionalInfo = ""

            If dtHead.Rows.Count > 0 Then

                If Not IsDBNull(dtHead.Rows(0)("BloodGroup")) Then
                    If dtHead.Rows(0)("BloodGroup").ToString.Trim.Length > 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>Blood Group : " + Server.HtmlEncode(dtHead.Rows(0)("BloodGroup").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtHead.Rows(0)("Nationality")) Then
                    If dtHead.Rows(0)("Nationality").ToString.Trim.Length > 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>Nationality : " + Server.HtmlEncode(dtHead.Rows(0)("Nationality").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtHead.Rows(0)("MaritalStatus")) Then
                    If dtHead.Rows(0)("MaritalStatus").ToString.Trim.Length > 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>Marital Status : " + Server.HtmlEncode(dtHead.Rows(0)("MaritalStatus").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtHead.Rows(0)("Religion")) Then
                    If dtHead.Rows(0)("Religion").ToString.Trim.Length > 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>Religion : " + Server.HtmlEncode(dtHead.Rows(0)("Religion").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtHead.Rows(0)("Doctor")) Then
                    If dtHead.Rows(0)("Doctor").ToString.Trim.Length > 0 Then
                        AdditionalInfo += "<span style='color:#C71585;'>Consultant : " + Server.HtmlEncode(dtHead.Rows(0)("Doctor").ToString()) + "</span> | "
                    End If
                End If

                AdditionalInfo = AdditionalInfo.Trim
                If Strings.Right(AdditionalInfo, 1) = "|" Then AdditionalInfo = Strings.Left(AdditionalInfo, Strings.Len(AdditionalInfo) - 1)

            End If

            If AdditionalInfo.Trim.Length > 0 Then
                strSource = strSource.Replace("[AdditionalInfo]", AdditionalInfo)
                ' The wrapper div is narrowed to 80% and centred. Its top offset is 45% when the
                ' demographic strip has content and 40% when it is empty; this is the only
                ' difference between the branches.
                comSource.AppendLine("<div  style='width:80%; top: 45%;left: 10%;margin:auto; '>")
            Else
                strSource = strSource.Replace("[AdditionalInfo]", "")
                comSource.AppendLine("<div  style='width:80%; top: 40%;left: 10%;margin:auto; '>")
            End If


            'Clinical Details

            Dim bllClinical As New InPatientBLL()
            Dim dtClinical As New DataTable()
            Dim dvClinical As New DataView()
            ' Same IP_NO handling as in the pain report: a missing value throws on Trim, and the
            ' catch block handles it.
            dtClinical = bllClinical.GetIPBloodSugarDetails(Request("IP_NO").Trim().ToString())

            If dtClinical.Rows.Count > 0 Then

                ' Two-row header. Time and Insulin span two columns each, and their sub-headings
                ' (Type/Time and Type/Dose) sit in the second row. The other columns use rowspan
                ' 2, giving ten leaf columns that match the ten cells per data row.
                comSource.AppendLine("<table cellpadding='2px' cellspacing=0 class='TableData' style='width:100%;'>")
                comSource.AppendLine("<tr>")
                comSource.AppendLine("<th class='TableHead' rowspan=""2"" align='left' style='width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:1px solid silver;color:navy;'>Sl#</th>")
                comSource.AppendLine("<th class='TableHead' rowspan=""2"" align='left;'  style='text-align:left;background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Date</th>")
                comSource.AppendLine("<th class='TableHead' colspan=""2"" align='center' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Time</th>")
                comSource.AppendLine("<th class='TableHead' rowspan=""2"" align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Blood Sugar</th>")
                comSource.AppendLine("<th class='TableHead' rowspan=""2"" align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Urine Ketones</th>")
                comSource.AppendLine("<th class='TableHead' colspan=""2"" align='center' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Insulin</th>")

                comSource.AppendLine("<th class='TableHead' rowspan=""2"" align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Name</th>")
                comSource.AppendLine("<th class='TableHead' rowspan=""2"" align='left' style='background:transparent;border-right:1px solid silver;border-top:1px solid silver;color:navy;' >Double Verified User</th>")

                comSource.AppendLine("</tr>")

                comSource.AppendLine("<tr>")
                comSource.AppendLine("<th class='TableHead' align='left' style='border-right:1px solid silver;color:navy;background:transparent;'>Type</th>")
                comSource.AppendLine("<th class='TableHead' align='left' style='border-right:1px solid silver;color:navy;background:transparent;'>Time</th>")

                comSource.AppendLine("<th class='TableHead' align='left' style='border-right:1px solid silver;color:navy;background:transparent;'>Type</th>")
                comSource.AppendLine("<th class='TableHead' align='left' style='border-right:1px solid silver;color:navy;background:transparent;'>Dose</th>")
                comSource.AppendLine("</tr>")

                dvClinical = dtClinical.DefaultView
                ' Sorts by BSC_DATE descending, so the newest readings come first. Because full
                ' date-times are sorted, all readings from one calendar day are adjacent, which
                ' the ditto logic below depends on.
                dvClinical.Sort = "BSC_DATE desc"
                ' currentDay holds the formatted day of the last row that showed a full date.
                ' dateText is the text placed in the Date cell for the current row.
                Dim currentDay As String = ""
                Dim dateText As String = ""
                Dim slno = 0
                For Each dr As DataRow In dvClinical.ToTable().Rows
                    slno = slno + 1
                    ' The first row always shows its full date. Later rows compare their formatted
                    ' day with currentDay. For rows dated day A, day A and day B, the Date column
                    ' reads A, ditto, B.
                    If slno = 1 Then
                        currentDay = genFun.GetDateString(dr("BSC_DATE"), "dd/MM/yyyy")
                        dateText = currentDay
                    Else
                        ' The comparison uses the dd/MM/yyyy string, so two readings at different
                        ' times on the same day count as the same day.
                        If currentDay = genFun.GetDateString(dr("BSC_DATE"), "dd/MM/yyyy") Then
                            dateText = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;,,"
                        Else
                            currentDay = genFun.GetDateString(dr("BSC_DATE"), "dd/MM/yyyy")
                            dateText = currentDay
                        End If
                    End If
                    comSource.AppendLine("<tr>")
                    comSource.AppendLine("<td class='TableData' style='border-right:1px dotted silver;border-left:1px dotted silver; padding: 5px;'>" & slno & "</td>")
                    ' dateText holds either a formatted date or the fixed ditto markup, never database
                    ' text. This is why it is inserted without HtmlEncode, unlike the other cells.
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px dotted silver;padding: 5px;'>" & dateText & "</td>")
                    ' Every database value in the remaining cells is converted with ToString and
                    ' HTML-encoded. DBNull values appear as empty cells rather than raising an
                    ' error.
                    comSource.AppendLine("<td class='TableData' nowrap style='text-align:left;border-right:1px dotted silver;padding: 5px;'>" & Server.HtmlEncode(dr("TIME_TYPE").ToString()) & "</td>")
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px dotted silver;padding: 5px;'>" & Server.HtmlEncode(dr("RES_TIME").ToString()) & "</td>")
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px dotted silver;padding: 5px;'>" & Server.HtmlEncode(dr("BLOOD_SUGAR").ToString()) & "</td>")
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px dotted silver;padding: 5px;padding: 5px;'>" & Server.HtmlEncode(dr("URINE_KETO").ToString()) & "</td>")
                    comSource.AppendLine("<td class='TableData' nowrap style='text-align:left;border-right:1px dotted silver;padding: 5px;'>" & Server.HtmlEncode(dr("INSU_TYPE").ToString()) & "</td>")
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px dotted silver;padding: 5px;'>" & Server.HtmlEncode(dr("INSU_DOSE").ToString()) & "</td>")
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px dotted silver;padding: 5px;'>" & Server.HtmlEncode(dr("USC_NAME").ToString()) & "</td>")
                    comSource.AppendLine("<td class='TableData' style='text-align:left;border-right:1px dotted silver;padding: 5px;'>" & Server.HtmlEncode(dr("VERFIEDUSER").ToString()) & "</td>")

                    comSource.AppendLine("</tr>")
                Next
                comSource.AppendLine("</table>")
            End If

            comSource.AppendLine("</div>")

            ' As in the pain report, the table replaces [DetailsLink], and the filled template
            ' becomes the div's raw InnerHtml.
            strSource = strSource.Replace("[DetailsLink]", comSource.ToString())
            PatientRecordDiv.InnerHtml = strSource


        Catch ex As Exception
            Dim gn As New GenFunction()
            ' Failures are logged the same way as in LoadPainAssessment and are not rethrown, so
            ' the chart silently does not render.
            gn.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub

#End Region

End Class
