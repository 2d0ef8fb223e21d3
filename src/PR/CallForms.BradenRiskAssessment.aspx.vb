' Builds a printable Braden risk assessment page for one inpatient, picked by the IP_NO request
' value, and writes it into PatientRecordDiv. LoadBradenRiskAssessment reads an HTML template from
' disk and fills its title, patient, hospital and additional-info placeholders. It then builds one
' table of up to five assessment dates, each split into M, E and N shift columns, and splices that
' table into the template. Every score cell comes from its own call to GetIPBARDENcategoryScore,
' keyed by patient, date, shift letter and a row label, so the label strings are also query
' values. The slot colours and slot order must match between the header rows and every body row
' for the columns to line up. Any exception is logged and PatientRecordDiv is left unassigned.
Imports System.Data.SqlClient
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.HttpContext
Imports System.IO

Partial Class PR_CallFroms
    Inherits System.Web.UI.Page

#Region "Risk Assessment / BradenRiskAssessment "

    ''' <summary>
    ''' The steps run in a fixed order: load the template, fill its placeholders, build the
    ''' additional-info line, then build the assessment table in PageBody, which goes into the
    ''' template only at the end. Nothing is rendered until the final InnerHtml assignment, so a
    ''' failure at any step leaves PatientRecordDiv as it was. The number of business-layer calls
    ''' grows with the number of dates shown. With five dates the table makes up to 270 score
    ''' queries: three sections of six rows, times five date slots, times three shifts.
    ''' </summary>
    Sub LoadBradenRiskAssessment()
        Try
            Dim objBLL As New InPatientBLL
            Dim dtPatientInfo As New DataTable

            ' PageBody collects only the wrapper div and the assessment table that replace
            ' [DetailsLink]. The title, patient and additional-info parts are written straight
            ' into strPrintHtml.
            Dim PageBody As New System.Text.StringBuilder
            Dim ObjGen As New GenFunction

            Dim strPrintHtml As String = ""
            Dim TblTitle As String
            ' Server.MapPath("~") gives the application root on disk, so the template must sit at
            ' Html\AssessmentCommon.htm under that root. If the file is missing, OpenText throws
            ' and control goes to the Catch block.
            Dim _FilePath As String = Server.MapPath("~") + "\Html\"
            Dim f As New FileInfo(_FilePath & "AssessmentCommon.htm")
            Dim TextReader As StreamReader = f.OpenText()

            ' HtmlDecode turns any HTML entities in the file into literal characters before the
            ' placeholders are replaced, so the page receives the decoded text.
            strPrintHtml = Server.HtmlDecode(TextReader.ReadToEnd())
            ' The reader is closed right after the single read, and the file is not used again.
            TextReader.Close()
            ' The title is a one-cell, full-width table built by concatenation and placed wherever
            ' the template holds [Title_Head].
            TblTitle = "<table width='100%' border='0' class='HeadStyle' align='center' cellspacing='0' cellpadding='5'><tbody><tr>"
            TblTitle = TblTitle & "<td class='HeadStyle' style='text-align: center;' width='100%'>"
            TblTitle = TblTitle & "<strong>Braden Risk Assessment</strong>"
            TblTitle = TblTitle & " </td></tr></tbody></table>"

            ' String.Replace swaps every occurrence, so a placeholder that appears more than once
            ' in the template is filled at each place.
            strPrintHtml = strPrintHtml.Replace("[Title_Head]", TblTitle)

            '--------------------------Patient Info Start----------------------------'
            strPrintHtml = strPrintHtml.Replace("[tableIPPatientInfo]", GenerateIpPatientInfo(""))
            ' The return value of this call is not assigned here, so whether it changes the
            ' template depends on how HospitalInformation receives strPrintHtml.
            ObjGen.HospitalInformation(strPrintHtml, "")
            ' ''----------Additinal Patient Info Start--------------------'
            dtPatientInfo = objBLL.GetInPatientADDITIONALInfo(Request("IP_NO"))
            ' AdditionalInfo stays empty when the lookup returns no rows. Only the first row is
            ' ever read, even if more are returned.
            Dim AdditionalInfo As String = ""
            If dtPatientInfo.Rows.Count > 0 Then
                ' Each of the five fields follows the same rule. It is skipped when DBNull or when
                ' blank after trimming; otherwise its raw value is HTML-encoded and appended as a
                ' coloured span followed by " | ". The consultant span uses a different colour
                ' from the other four.
                If Not IsDBNull(dtPatientInfo.Rows(0)("BloodGroup")) Then
                    ' The double negative keeps the field only when its trimmed length is above
                    ' zero, so a value made only of spaces adds nothing.
                    If Not dtPatientInfo.Rows(0)("BloodGroup").ToString().Trim().Length <= 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>" + "Blood Group : " + Server.HtmlEncode(dtPatientInfo.Rows(0)("BloodGroup").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtPatientInfo.Rows(0)("Nationality")) Then
                    If Not dtPatientInfo.Rows(0)("Nationality").ToString().Trim().Length <= 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>" + "Nationality : " + Server.HtmlEncode(dtPatientInfo.Rows(0)("Nationality").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtPatientInfo.Rows(0)("MaritalStatus")) Then
                    If Not dtPatientInfo.Rows(0)("MaritalStatus").ToString().Trim().Length <= 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>" + "Marital Status : " + Server.HtmlEncode(dtPatientInfo.Rows(0)("MaritalStatus").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtPatientInfo.Rows(0)("Religion")) Then
                    If Not dtPatientInfo.Rows(0)("Religion").ToString().Trim().Length <= 0 Then
                        AdditionalInfo += "<span style='color:Navy;'>" + "Religion : " + Server.HtmlEncode(dtPatientInfo.Rows(0)("Religion").ToString()) + "</span> | "
                    End If
                End If

                If Not IsDBNull(dtPatientInfo.Rows(0)("Doctor")) Then
                    If Not dtPatientInfo.Rows(0)("Doctor").ToString().Trim().Length <= 0 Then
                        AdditionalInfo += "<span style='color:#C71585;'>" + "Consultant : " + Server.HtmlEncode(dtPatientInfo.Rows(0)("Doctor").ToString()) + "</span> | "
                    End If
                End If

                ' Trimming first exposes the separator left after the last field. Example: with
                ' only a blood group present, the text ends in "</span> | ". Trimming leaves
                ' "</span> |", and Left then drops the final bar, which leaves "</span> " with one
                ' trailing space.
                AdditionalInfo = AdditionalInfo.Trim()
                If Right(AdditionalInfo, 1) = "|" Then
                    AdditionalInfo = Left(AdditionalInfo, Len(AdditionalInfo) - 1)
                End If
            End If


            ' The line is trimmed and checked again. When it has content, the wrapper div starts
            ' at top 45%; otherwise it starts at 40% and the placeholder is replaced with an empty
            ' string, so [AdditionalInfo] never shows in the output.
            If (AdditionalInfo.Trim().Length > 0) Then
                strPrintHtml = strPrintHtml.Replace("[AdditionalInfo]", AdditionalInfo)
                ' Both branches open the same wrapper div. Its closing tag is appended after the
                ' table block, whether or not a table was built.
                PageBody.AppendLine("<div  style='width:80%; top: 45%;left: 10%;margin:auto;'>")
            Else
                strPrintHtml = strPrintHtml.Replace("[AdditionalInfo]", "")
                PageBody.AppendLine("<div  style='width:80%; top: 40%;left: 10%;margin:auto; '>")
            End If
            ' ''----------Additinal Patient Info End--------------------'

            Dim objInPatientBLL As New InPatientBLL
            Dim dtBradenDates As New DataTable
            Dim dvBradenDates As New DataView
            Dim HeadStyle As String = ""

            ' This lookup trims IP_NO, while the additional-info lookup above passes it unchanged.
            ' If IP_NO is absent, Request returns Nothing and Trim throws, which lands in the
            ' Catch block.
            dtBradenDates = objInPatientBLL.GetIPBARDENdates(Request("IP_NO").Trim.ToString)

            ' When no assessment dates exist, the whole table is skipped and only the empty
            ' wrapper div replaces [DetailsLink].
            If dtBradenDates.Rows.Count > 0 Then
                ' Every row of this table is 17 cells wide: a serial-number column, a label
                ' column, and fifteen shift columns (five date slots times M, E and N). Changing
                ' the slot or shift count means updating every colspan of 17 and 15, and every
                ' loop bound of 4.
                PageBody.AppendLine("<table cellpadding='2px' cellspacing=0 class='TableData' style='width:100%;'>")
                PageBody.AppendLine("<tr>")
                PageBody.AppendLine("<th class='TableHead' colspan=""17""  align='center' style='width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:1px solid silver;color:navy;padding:10px;font-weight:bold;'>")
                PageBody.AppendLine("Braden Risk Assessment Check List")
                PageBody.AppendLine("</th>")
                PageBody.AppendLine("</tr>")

                PageBody.AppendLine("<tr>")
                PageBody.AppendLine("<th class='TableHead'  align='left' style='width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                PageBody.AppendLine("<th class='TableHead'  align='left;'  style='text-align:left;background:transparent;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >Date of Assessment</th>")
                dvBradenDates = dtBradenDates.DefaultView
                ' The descending sort puts the newest date in slot 0. Example: dates on the 10th,
                ' 12th and 11th fill slots 0, 1 and 2 with the 12th, 11th and 10th. Any date older
                ' than the fifth newest is never shown.
                dvBradenDates.Sort = "BR_DATE desc"
                ''---------------

                For i As Integer = 0 To 4
                    ' The five slot colours set here are repeated, in the same order, in every
                    ' slot loop below and in the hard-coded shift header rows. Slot i must get the
                    ' same colour everywhere so that a date's cells read as one group. The
                    ' trailing semicolon in each value lets it be joined directly to the rest of
                    ' the style attribute.
                    HeadStyle = ""
                    Select Case i
                        Case 0
                            HeadStyle = "#FFF0F5;"
                        Case 1
                            HeadStyle = "#FFF9F2;"
                        Case 2
                            HeadStyle = "#DDF6EF;"
                        Case 3
                            HeadStyle = "#E8F0FA;"
                        Case 4
                            HeadStyle = "#F4FBE8;"
                    End Select

                    ' The test means i is less than the number of dates. Slots past the last date
                    ' get three blank cells, so every row still has fifteen shift cells. Example:
                    ' with two dates, slots 0 and 1 show dates and slots 2 to 4 are blank. The
                    ' count is taken from the view's table, which equals the view's count because
                    ' no row filter is set here.
                    If (i <= dvBradenDates.Table.Rows.Count - 1) Then
                        ' The assignment converts the field to Date implicitly. A DBNull in
                        ' BR_DATE would throw an InvalidCastException and end the whole render in
                        ' the Catch block.
                        Dim AssessmentDate As Date = dvBradenDates(i)("BR_DATE")
                        ' A date fills its three shift columns with the day, the month and the
                        ' two-digit year, each padded to two digits, so the date reads across the
                        ' M, E and N cells below it. A date on day 7 shows 07 in the first cell.
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Format(AssessmentDate, "dd") & "</th>")
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Format(AssessmentDate, "MM") & "</th>")
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Format(AssessmentDate, "yy") & "</th>")
                    Else
                        ' An empty slot still emits three cells in the slot's colour, which keeps
                        ' the colour bands continuous across the table.
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                    End If
                Next

                PageBody.AppendLine("</tr>")

                ''---------------
                PageBody.AppendLine("<tr>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                PageBody.AppendLine("<th class='TableHead'  align='center;'  style='text-align:left;background:transparent;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >Shift</th>")
                ' These fifteen hard-coded cells follow the HeadStyle colours for slots 0 to 4,
                ' three cells per slot in M, E, N order. This row must stay in step with the loops
                ' if the colours change.
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF0F5;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >M</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF0F5;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >E </th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF0F5;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >N</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF9F2;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >M</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF9F2;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >E</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF9F2;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >N</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#DDF6EF;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >M</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#DDF6EF;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >E</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#DDF6EF;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >N</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#E8F0FA;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >M</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#E8F0FA;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >E</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#E8F0FA;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >N</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#F4FBE8;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >M</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#F4FBE8;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >E</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#F4FBE8;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >N</th>")
                PageBody.AppendLine("</tr>")

                ''---------------
                PageBody.AppendLine("<tr>")
                PageBody.AppendLine("<th class='TableHead'  align='left' style='padding:5px;width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:0px solid silver;color:#A0522D;'>Sl#</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center'  style='background:transparent;border-right:1px solid silver;border-top:0px solid silver;color:#A0522D;' >Category</th>")
                ' The Score heading spans all fifteen shift columns, so that with Sl# and Category
                ' the row totals 17 cells.
                PageBody.AppendLine("<th class='TableHead' colspan=""15"" align='center' style='background:transparent;border-right:1px solid silver;border-top:0px solid silver;color:#A0522D;' >Score</th>")
                PageBody.AppendLine("</tr>")
                ' BRT_BRAD_TYPE_DESC is both the visible row label and the category filter passed
                ' to GetIPBARDENcategoryScore. Editing a label's text changes which stored scores
                ' that row finds.
                Dim BRT_BRAD_TYPE_DESC As String = ""
                ' Six category rows are built. The Select covers every value of p, so the label is
                ' always set before it is used.
                For p As Integer = 0 To 5
                    PageBody.AppendLine("<tr>")

                    Select Case p
                        Case 0
                            BRT_BRAD_TYPE_DESC = "Sensory perception: Ability to respond meaningfully to pressure related discomfort"
                        Case 1
                            BRT_BRAD_TYPE_DESC = "Mobility: Ability to change and maintain own position"
                        Case 2
                            BRT_BRAD_TYPE_DESC = "Activity: Degree of physical activity"
                        Case 3
                            BRT_BRAD_TYPE_DESC = "Moisture: Degree to which skin is exposed to moisture"
                        Case 4
                            BRT_BRAD_TYPE_DESC = "Fraction Shear"
                        Case 5
                            BRT_BRAD_TYPE_DESC = "Nutrition"
                    End Select
                    ' In VB, + binds tighter than &, so p + 1 is computed before concatenation and
                    ' the rows are numbered 1 to 6.
                    PageBody.AppendLine("<th class='TableHead'  align='center' style='width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:0px solid silver;color:navy;'>" & p + 1 & "</th>")
                    ' The label is written without encoding; it is always one of the fixed strings
                    ' above.
                    PageBody.AppendLine("<th class='TableHead'  align='left;'  style='text-align:left;background:transparent;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >" & BRT_BRAD_TYPE_DESC & "</th>")
                    For i As Integer = 0 To 4
                        HeadStyle = ""
                        Select Case i
                            Case 0
                                HeadStyle = "#FFF0F5;"
                            Case 1
                                HeadStyle = "#FFF9F2;"
                            Case 2
                                HeadStyle = "#DDF6EF;"
                            Case 3
                                HeadStyle = "#E8F0FA;"
                            Case 4
                                HeadStyle = "#F4FBE8;"
                        End Select
                        If (i <= dvBradenDates.Table.Rows.Count - 1) Then
                            ' The date comes from the same sorted view as the header, so slot i in
                            ' a body row queries the date shown in slot i of the header.
                            Dim AssessmentDate As Date = dvBradenDates(i)("BR_DATE")
                            Dim dtBradCategoryScore As New DataTable
                            ' The call takes the patient number, the assessment date, the shift
                            ' letter, the category text and the literal "BRN_DESC"; the later
                            ' sections pass "TURNDESC" and "NUR_DESC" with their own label sets.
                            ' Only BRN_score from the first returned row is shown, HTML-encoded.
                            ' An empty result gives a blank cell.
                            dtBradCategoryScore = objInPatientBLL.GetIPBARDENcategoryScore(Request("IP_NO").Trim.ToString, AssessmentDate, "M", BRT_BRAD_TYPE_DESC, "BRN_DESC")
                            If dtBradCategoryScore.Rows.Count > 0 Then
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Server.HtmlEncode(dtBradCategoryScore.Rows(0)("BRN_score").ToString()) & "</th>")
                            Else
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            End If

                            dtBradCategoryScore = New DataTable
                            ' The evening and night calls repeat the morning call with only the
                            ' shift letter changed. The M, E, N order must match the shift header
                            ' row.
                            dtBradCategoryScore = objInPatientBLL.GetIPBARDENcategoryScore(Request("IP_NO").Trim.ToString, AssessmentDate, "E", BRT_BRAD_TYPE_DESC, "BRN_DESC")
                            If dtBradCategoryScore.Rows.Count > 0 Then
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Server.HtmlEncode(dtBradCategoryScore.Rows(0)("BRN_score").ToString()) & "</th>")
                            Else
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            End If

                            dtBradCategoryScore = New DataTable
                            dtBradCategoryScore = objInPatientBLL.GetIPBARDENcategoryScore(Request("IP_NO").Trim.ToString, AssessmentDate, "N", BRT_BRAD_TYPE_DESC, "BRN_DESC")
                            If dtBradCategoryScore.Rows.Count > 0 Then
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Server.HtmlEncode(dtBradCategoryScore.Rows(0)("BRN_score").ToString()) & "</th>")
                            Else
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            End If

                        Else
                            ' Slots with no date emit three blank cells and make no queries.
                            PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                        End If
                    Next
                    ' Each category row ends with exactly fifteen shift cells after its two label
                    ' cells, whatever the number of dates.
                    PageBody.AppendLine("</tr>")
                Next
                ''---------------- Nursing Intervension Check List -----------------------

                PageBody.AppendLine("<tr>")
                ' The second section continues the same table instead of starting a new one, so
                ' its banner also spans 17 columns and its cells share the column widths of the
                ' first section.
                PageBody.AppendLine("<th class='TableHead' colspan=""17""  align='center' style='width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:0px solid silver;color:navy;padding:10px;font-weight:bold;'>")
                PageBody.AppendLine("Nursing Intervention Check List")
                PageBody.AppendLine("</th>")
                PageBody.AppendLine("</tr>")

                PageBody.AppendLine("<tr>")
                PageBody.AppendLine("<th class='TableHead'  align='left' style='width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                PageBody.AppendLine("<th class='TableHead'  align='left;'  style='text-align:left;background:transparent;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >Date</th>")
                ' The date header is repeated for the intervention section. Its five slots use the
                ' same colours and the same row order, so the intervention columns line up with
                ' the date header.
                ''---------------

                For i As Integer = 0 To 4
                    HeadStyle = ""
                    Select Case i
                        Case 0
                            HeadStyle = "#FFF0F5;"
                        Case 1
                            HeadStyle = "#FFF9F2;"
                        Case 2
                            HeadStyle = "#DDF6EF;"
                        Case 3
                            HeadStyle = "#E8F0FA;"
                        Case 4
                            HeadStyle = "#F4FBE8;"
                    End Select

                    If (i <= dvBradenDates.Table.Rows.Count - 1) Then
                        Dim AssessmentDate As Date = dvBradenDates(i)("BR_DATE")
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Format(AssessmentDate, "dd") & "</th>")
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Format(AssessmentDate, "MM") & "</th>")
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Format(AssessmentDate, "yy") & "</th>")
                    Else
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                        PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                    End If
                Next

                PageBody.AppendLine("</tr>")

                ''---------------
                PageBody.AppendLine("<tr>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                ' This shift header repeats the first section's row cell for cell, so the
                ' intervention scores fall under the same M, E, N columns.
                PageBody.AppendLine("<th class='TableHead'  align='center;'  style='text-align:left;background:transparent;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >Shift</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF0F5;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >M</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF0F5;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >E </th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF0F5;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >N</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF9F2;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >M</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF9F2;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >E</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#FFF9F2;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >N</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#DDF6EF;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >M</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#DDF6EF;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >E</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#DDF6EF;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >N</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#E8F0FA;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >M</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#E8F0FA;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >E</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#E8F0FA;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >N</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#F4FBE8;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >M</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#F4FBE8;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >E</th>")
                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:#F4FBE8;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >N</th>")
                PageBody.AppendLine("</tr>")

                ''---------------
                PageBody.AppendLine("<tr>")
                PageBody.AppendLine("<th class='TableHead'  align='left' style='padding:5px;width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:0px solid silver;color:#A0522D;'>Sl#</th>")
                ' In this header row the label column is titled for the turn section. The turn
                ' rows below fill it with one image spanning all six rows.
                PageBody.AppendLine("<th class='TableHead'  align='center'  style='background:transparent;border-right:1px solid silver;border-top:0px solid silver;color:#A0522D;' >Turn Clock Position Method</th>")
                PageBody.AppendLine("<th class='TableHead' colspan=""15"" align='center' style='background:transparent;border-right:1px solid silver;border-top:0px solid silver;color:#A0522D;' >Score</th>")
                PageBody.AppendLine("</tr>")
                ' dtM, dtE and dtN hold the three shift results for the current slot. They are
                ' replaced on every slot of every row, so no result carries over between slots.
                Dim dtM As New System.Data.DataTable
                Dim dtE As New System.Data.DataTable
                Dim dtN As New System.Data.DataTable

                'Back Care & Position changes
                Dim TurnHour As Integer = 0
                ' There are six rows, one per turn. The query arguments for a slot do not depend
                ' on p, so each row reruns the same three calls and reads a different column of
                ' the same first result row.
                For p As Integer = 0 To 5
                    PageBody.AppendLine("<tr>")
                    ' Only the first row emits the serial and image cells, each with rowspan 6.
                    ' Rows 1 to 5 therefore start directly with their fifteen shift cells, and the
                    ' two spanned cells fill their first two columns.
                    If (p = 0) Then
                        PageBody.AppendLine("<th class='TableHead' rowspan=""6"" align='center' style='width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:0px solid silver;color:navy;'>" & "1" & "</th>")
                        ' The image path is relative to the page's URL, one folder up into img.
                        PageBody.AppendLine("<th class='TableHead' rowspan=""6""  align='center;'  style='background:transparent;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >" & "<img style='width:40%;' src='../img/TPM.png' />" & "</th>")
                    End If
                    ' TurnHour goes up by 2 before each of the six rows, so every filled cell is
                    ' prefixed with 2, 4, 6, 8, 10 and then 12 for rows 0 to 5. The same prefix is
                    ' used in all fifteen cells of a row.
                    TurnHour = TurnHour + 2
                    For i As Integer = 0 To 4
                        HeadStyle = ""
                        Select Case i
                            Case 0
                                HeadStyle = "#FFF0F5;"
                            Case 1
                                HeadStyle = "#FFF9F2;"
                            Case 2
                                HeadStyle = "#DDF6EF;"
                            Case 3
                                HeadStyle = "#E8F0FA;"
                            Case 4
                                HeadStyle = "#F4FBE8;"
                        End Select

                        If (i <= dvBradenDates.Table.Rows.Count - 1) Then
                            Dim AssessmentDate As Date = dvBradenDates(i)("BR_DATE")

                            dtM = New DataTable
                            ' All three shift queries use the fixed category "Back Care & Position
                            ' changes" with "TURNDESC" as the last argument, unlike the other
                            ' sections, where the label text varies by row.
                            dtM = objInPatientBLL.GetIPBARDENcategoryScore(Request("IP_NO").Trim.ToString, AssessmentDate, "M", "Back Care & Position changes", "TURNDESC")
                            dtE = New DataTable
                            dtE = objInPatientBLL.GetIPBARDENcategoryScore(Request("IP_NO").Trim.ToString, AssessmentDate, "E", "Back Care & Position changes", "TURNDESC")

                            dtN = New DataTable
                            dtN = objInPatientBLL.GetIPBARDENcategoryScore(Request("IP_NO").Trim.ToString, AssessmentDate, "N", "Back Care & Position changes", "TURNDESC")

                            ' Row p reads column p + 1 of the first result row, so columns 1 to 6
                            ' hold the six turn entries and column 0 is never shown. A result with
                            ' fewer than seven columns makes the index throw and sends the whole
                            ' method to the Catch block.
                            If (dtM.Rows.Count > 0) Then
                                If Not IsDBNull(dtM.Rows(0)(p + 1)) Then
                                    ' On the third row (p = 2) TurnHour is 6, so a stored value of
                                    ' "X " is trimmed, encoded and shown as "6 / X". The nowrap
                                    ' attribute keeps the pair on one line.
                                    PageBody.AppendLine("<th class='TableHead'  align='center' nowrap style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & TurnHour.ToString() & " / " & Server.HtmlEncode(dtM.Rows(0)(p + 1).ToString().Trim()) & "</th>")
                                Else
                                    PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                                End If
                            Else
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            End If

                            ' The evening and night cells follow the same rules as the morning
                            ' cell: a blank cell for an empty result or for a DBNull in the column
                            ' being read.
                            If (dtE.Rows.Count > 0) Then
                                If Not IsDBNull(dtE.Rows(0)(p + 1)) Then
                                    PageBody.AppendLine("<th class='TableHead'  align='center' nowrap style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & TurnHour.ToString() & " / " & Server.HtmlEncode(dtE.Rows(0)(p + 1).ToString().Trim()) & "</th>")
                                Else
                                    PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                                End If
                            Else
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            End If

                            If (dtN.Rows.Count > 0) Then
                                If Not IsDBNull(dtN.Rows(0)(p + 1)) Then
                                    PageBody.AppendLine("<th class='TableHead'  align='center' nowrap style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & TurnHour.ToString() & " / " & Server.HtmlEncode(dtN.Rows(0)(p + 1).ToString().Trim()) & "</th>")
                                Else
                                    PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                                End If
                            Else
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            End If

                        Else
                            PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                        End If
                    Next
                    PageBody.AppendLine("</tr>")
                Next


                ' NUR_DESC is both the intervention label and the filter value sent with
                ' "NUR_DESC". The Select assigns it for every p from 0 to 5 before use.
                Dim NUR_DESC As String
                For p As Integer = 0 To 5
                    PageBody.AppendLine("<tr>")

                    Select Case p
                        Case 0
                            NUR_DESC = "Pressure Reduction"
                        Case 1
                            NUR_DESC = "Maximal Remobilization"
                        Case 2
                            NUR_DESC = "Heels Protected"
                        Case 3
                            NUR_DESC = "Moisture Managed"
                        Case 4
                            NUR_DESC = "Friction and Shear Managed"
                        Case 5
                            NUR_DESC = "Alpha/Nimbus Bed Used"
                    End Select
                    ' The serial numbers here run from 2 to 7 (p + 2), continuing after the single
                    ' turn row group numbered 1.
                    PageBody.AppendLine("<th class='TableHead'  align='center' style='width:5px;background:transparent;border-right:1px solid silver;border-left:1px solid silver;border-top:0px solid silver;color:navy;'>" & p + 2 & "</th>")
                    PageBody.AppendLine("<th class='TableHead'  align='left;'  style='text-align:left;background:transparent;border-right:1px solid silver;border-top:0px solid silver;color:navy;' >" & NUR_DESC & "</th>")
                    For i As Integer = 0 To 4
                        HeadStyle = ""
                        Select Case i
                            Case 0
                                HeadStyle = "#FFF0F5;"
                            Case 1
                                HeadStyle = "#FFF9F2;"
                            Case 2
                                HeadStyle = "#DDF6EF;"
                            Case 3
                                HeadStyle = "#E8F0FA;"
                            Case 4
                                HeadStyle = "#F4FBE8;"
                        End Select
                        If (i <= dvBradenDates.Table.Rows.Count - 1) Then
                            Dim AssessmentDate As Date = dvBradenDates(i)("BR_DATE")
                            Dim dtBradCategoryScore As New DataTable
                            ' These intervention queries read NUR_score instead of BRN_score.
                            ' Otherwise the per-shift pattern matches the category section: three
                            ' calls per filled slot, and the first row only.
                            dtBradCategoryScore = objInPatientBLL.GetIPBARDENcategoryScore(Request("IP_NO").Trim.ToString, AssessmentDate, "M", NUR_DESC, "NUR_DESC")
                            If dtBradCategoryScore.Rows.Count > 0 Then
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Server.HtmlEncode(dtBradCategoryScore.Rows(0)("NUR_score").ToString()) & "</th>")
                            Else
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            End If

                            dtBradCategoryScore = New DataTable
                            dtBradCategoryScore = objInPatientBLL.GetIPBARDENcategoryScore(Request("IP_NO").Trim.ToString, AssessmentDate, "E", NUR_DESC, "NUR_DESC")
                            If dtBradCategoryScore.Rows.Count > 0 Then
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Server.HtmlEncode(dtBradCategoryScore.Rows(0)("NUR_score").ToString()) & "</th>")
                            Else
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            End If

                            dtBradCategoryScore = New DataTable
                            dtBradCategoryScore = objInPatientBLL.GetIPBARDENcategoryScore(Request("IP_NO").Trim.ToString, AssessmentDate, "N", NUR_DESC, "NUR_DESC")
                            If dtBradCategoryScore.Rows.Count > 0 Then
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'>" & Server.HtmlEncode(dtBradCategoryScore.Rows(0)("NUR_score").ToString()) & "</th>")
                            Else
                                PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            End If

                        Else
                            PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                            PageBody.AppendLine("<th class='TableHead'  align='center' style='background-color:" & HeadStyle & "border-right:1px solid silver;border-top:0px solid silver;color:navy;'></th>")
                        End If
                    Next
                    PageBody.AppendLine("</tr>")
                Next
                ' The table is closed only inside the branch that opened it, so a patient with no
                ' dates gets no table markup at all.
                PageBody.AppendLine("</table>")
                PageBody.AppendLine("<br />")
            End If

            ''---------------------------
            PageBody.AppendLine("</div>")
            ' The assembled body replaces [DetailsLink], which completes the template.
            strPrintHtml = strPrintHtml.Replace("[DetailsLink]", PageBody.ToString())
            ' This assignment is the method's only output. When an exception occurs earlier, it
            ' never runs.
            PatientRecordDiv.InnerHtml = strPrintHtml
        Catch ex As Exception
            ' The exception is logged and not rethrown, so the request goes on without an error
            ' page and the patient record area is simply left unfilled.
            Dim objGenFunctions As New GenFunction()
            ' The log entry records the method name from reflection, the exception message and the
            ' raw request URL, together with the exception object itself.
            objGenFunctions.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region


End Class
