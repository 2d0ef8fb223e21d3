' Builds a read-only initial assessment view for one inpatient by filling an HTML template and
' placing the result in PatientRecordDiv. LoadInitialAssessment reads InitialAssessment.htm from
' the site's Html folder and fills placeholders in a fixed order: patient info, then a line of
' additional details, then one large details block. That block is built in a StringBuilder from
' the first row of an assessment query. Both queries on InPatientBLL are keyed by the IP_NO
' request value. Every database value is HTML-encoded before it goes into the markup, while the
' template text itself is HTML-decoded. Any exception is written to the log through GenFunction
' and is not passed to the caller.
Imports System.IO
Imports System.Text
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Class PR_CallFroms
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills the page in a single pass. Later Replace calls only work once the template has been
    ''' read. PatientRecordDiv is assigned only at the very end, so a failure at any earlier step
    ''' never writes to it and only produces a log entry.
    ''' </summary>
    Public Sub LoadInitialAssessment()

        Try

            ' ipBll supplies both DataTables used below. Only row 0 of each table is ever read, so
            ' any extra rows the queries return are ignored.
            Dim ipBll As New InPatientBLL
            Dim IPAddDt As DataTable = New DataTable
            Dim IpasDt As DataTable = New DataTable

            ' AssStrBuild collects the details block. It always opens with a div and closes it
            ' after the If block, even when the assessment query returns no rows, so the
            ' [DetailsLink] slot never gets an unbalanced tag.
            Dim AssStrBuild As New StringBuilder
            Dim fun As New GenFunction
            Dim ipAssessmentHtml As String = ""
            ' Server.MapPath("~") turns the application root into a disk path, and the backslash
            ' joins build the file path from there. If the template file is missing, OpenText
            ' throws and control goes straight to the Catch block.
            Dim InitialAssessmentFilePath As String = Server.MapPath("~") & "\Html\"
            Dim fileassessInf As New IO.FileInfo(InitialAssessmentFilePath & "InitialAssessment.htm")
            Dim readerAssessmentInit As IO.StreamReader = fileassessInf.OpenText()
            ' The whole template is HTML-decoded, so any entity-encoded markup stored in the file
            ' becomes real tags before the placeholders are replaced.
            ipAssessmentHtml = Server.HtmlDecode(readerAssessmentInit.ReadToEnd)
            readerAssessmentInit.Close()

            ' Placeholders are plain text tokens matched by String.Replace. The match is
            ' case-sensitive and replaces every occurrence. A token that is not in the template is
            ' left alone without any error.
            ipAssessmentHtml = ipAssessmentHtml.Replace("[tableIPPatientInfo]", GenerateIpPatientInfo(""))
            fun.HospitalInformation(ipAssessmentHtml, "")

            ' Request("IP_NO") searches the query string, form, cookies and server variables in
            ' turn. If none holds IP_NO it yields Nothing, and that is passed straight to the
            ' query.
            IPAddDt = ipBll.GetInPatientADDITIONALInfo(Request("IP_NO"))

            Dim AdditionalInfo As String = ""
            ' When there is no additional-info row, AdditionalInfo stays empty and the Else branch
            ' below removes the placeholder.
            If IPAddDt.Rows.Count > 0 Then
                ' Each field is added only when it is neither DBNull nor blank after trimming.
                ' Each piece ends with " | ", so any mix of fields can be present and only the
                ' final separator needs stripping.
                If Not IsDBNull(IPAddDt.Rows(0).Item("BloodGroup")) AndAlso IPAddDt.Rows(0).Item("BloodGroup").ToString.Trim.Length > 0 Then
                    AdditionalInfo += "<span style='color:Navy;'>" + "Blood Group : " + Server.HtmlEncode(IPAddDt.Rows(0).Item("BloodGroup").ToString) + "</span> | "
                End If
                If Not IsDBNull(IPAddDt.Rows(0).Item("Nationality")) AndAlso IPAddDt.Rows(0).Item("Nationality").ToString.Trim.Length > 0 Then
                    AdditionalInfo += "<span style='color:Navy;'>" + "Nationality : " + Server.HtmlEncode(IPAddDt.Rows(0).Item("Nationality").ToString) + "</span> | "
                End If
                If Not IsDBNull(IPAddDt.Rows(0).Item("MaritalStatus")) AndAlso IPAddDt.Rows(0).Item("MaritalStatus").ToString.Trim.Length > 0 Then
                    AdditionalInfo += "<span style='color:Navy;'>" + "Marital Status : " + Server.HtmlEncode(IPAddDt.Rows(0).Item("MaritalStatus").ToString) + "</span> | "
                End If
                If Not IsDBNull(IPAddDt.Rows(0).Item("Religion")) AndAlso IPAddDt.Rows(0).Item("Religion").ToString.Trim.Length > 0 Then
                    AdditionalInfo += "<span style='color:Navy;'>" + "Religion : " + Server.HtmlEncode(IPAddDt.Rows(0).Item("Religion").ToString) + "</span> | "
                End If
                ' The consultant entry uses its own colour, unlike the navy used for the
                ' demographic fields above.
                If Not IsDBNull(IPAddDt.Rows(0).Item("Doctor")) AndAlso IPAddDt.Rows(0).Item("Doctor").ToString.Trim.Length > 0 Then
                    AdditionalInfo += "<span style='color:#C71585;'>" + "Consultant : " + Server.HtmlEncode(IPAddDt.Rows(0).Item("Doctor").ToString) + "</span> | "
                End If

                ' Worked case with only Blood Group set: the text ends in "</span> | ". Trim
                ' leaves "</span> |", Right(…,1) is "|", and Left with Len-1 drops that one
                ' character, leaving "</span> ". Left, Right and Len are VB string functions that
                ' count characters, not zero-based indexes.
                AdditionalInfo = AdditionalInfo.Trim
                If Right(AdditionalInfo, 1) = "|" Then
                    AdditionalInfo = Left(AdditionalInfo, Len(AdditionalInfo) - 1)
                End If
            End If
            ' Both branches open the same div. The only difference is whether [AdditionalInfo]
            ' gets the built text or is removed. The Trim test still matters because the block
            ' above can leave an empty string when every field is blank.
            If AdditionalInfo.Trim.Length > 0 Then

                ipAssessmentHtml = ipAssessmentHtml.Replace("[AdditionalInfo]", AdditionalInfo)
                AssStrBuild.AppendLine("<div  style=' '>")
            Else
                ipAssessmentHtml = ipAssessmentHtml.Replace("[AdditionalInfo]", "")
                AssStrBuild.AppendLine("<div  style=' '>")
            End If
            ' Only the first row of the assessment result is used. With no rows, the whole details
            ' table is skipped and the block holds just the empty div.
            IpasDt = ipBll.GetIPinitialAssessment(Request("IP_NO"), "admission")
            If IpasDt.Rows.Count > 0 Then
                ' The admission diagnosis, past history and discharge diagnosis sections each
                ' render as a separate heading table. Each appears only when its column has
                ' non-blank text, so an empty section disappears rather than showing a heading
                ' with nothing under it.
                If Not IsDBNull(IpasDt.Rows(0).Item("AdmissionDiagoniseDesc")) AndAlso IpasDt.Rows(0).Item("AdmissionDiagoniseDesc").ToString.Trim.Length > 0 Then
                    AssStrBuild.AppendLine("<table style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                    AssStrBuild.AppendLine("<tr >")
                    AssStrBuild.AppendLine("<td class='TableData' style='text-align:left;width:50%;font-weight:bold;font-size:12px;color:Maroon;'><span style='border-bottom:1px solid silver;'>" + "Diagnosis on Admission" + "</span></td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("<tr style=''>")
                    AssStrBuild.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;color:navy;'>" + Server.HtmlEncode(IpasDt.Rows(0).Item("AdmissionDiagoniseDesc").ToString.Trim) + "</td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("</table>")
                End If
                If Not IsDBNull(IpasDt.Rows(0).Item("PreHistoryDesc")) AndAlso IpasDt.Rows(0).Item("PreHistoryDesc").ToString.Trim.Length > 0 Then
                    AssStrBuild.AppendLine("<table style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                    AssStrBuild.AppendLine("<tr>")
                    AssStrBuild.AppendLine("<td class='TableData' style='text-align:left;width:50%;font-weight:bold;font-size:12px;color:Maroon;'><span style='border-bottom:1px solid silver;'>" + "Past Medical/Surgical History" + "</span></td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("<tr>")
                    AssStrBuild.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;color:navy;'>" + Server.HtmlEncode(IpasDt.Rows(0).Item("PreHistoryDesc").ToString.Trim) + "</td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("</table>")
                End If
                If Not IsDBNull(IpasDt.Rows(0).Item("DischargeDiagoniseDesc")) AndAlso IpasDt.Rows(0).Item("DischargeDiagoniseDesc").ToString.Trim.Length > 0 Then
                    AssStrBuild.AppendLine("<table style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                    AssStrBuild.AppendLine("<tr>")
                    AssStrBuild.AppendLine("<td class='TableData' style='text-align:left;width:50%;font-weight:bold;font-size:12px;color:Maroon;'><span style='border-bottom:1px solid silver;'>" + "Diagnosis on Discharge" + "</span></td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("<tr>")
                    AssStrBuild.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;color:navy;'>" + Server.HtmlEncode(IpasDt.Rows(0).Item("DischargeDiagoniseDesc").ToString.Trim) + "</td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("</table>")
                End If
                ' The grid below is laid out eight columns per row: label, red colon, value,
                ' spacer, second label, colon, second value and an empty trailing cell. The
                ' full-width rows further down use colspan 8 to match. These fields only test for
                ' DBNull, so an empty string shows an empty cell rather than "--".
                AssStrBuild.AppendLine("<table cellpadding=0 cellspacing=0 style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                AssStrBuild.AppendLine("<tr>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;'>")
                AssStrBuild.AppendLine("Ambulatory Status")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;color:red;text-align:left'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;'>")
                ' Each single-value field prints the trimmed, encoded text, or "--" when the
                ' column is DBNull. The same pattern repeats for appearance, allergy, infectivity,
                ' isolation, restraint, ordering doctor and consent.
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_AMBSTATUS")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_AMBSTATUS").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                ' The 16% spacer cell keeps the two label/value pairs apart. Its zero-width border
                ' draws nothing.
                AssStrBuild.AppendLine("<td style='width:16%;text-align:center;color:gray;height:20px;border-left:0px solid gray;'>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;'>")
                AssStrBuild.AppendLine("Appearance")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;color:red;text-align:left'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_APPEARANCE")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_APPEARANCE").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td></td>")
                AssStrBuild.AppendLine("</tr>")


                AssStrBuild.AppendLine("<tr>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;'>")
                AssStrBuild.AppendLine("Allergic To")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;color:red;text-align:left'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_ALLERGY")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_ALLERGY").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:16%;text-align:center;color:gray;height:20px;border-left:0px solid gray;'>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;'>")
                AssStrBuild.AppendLine("Infectivity")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;text-align:left;color:red;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_INFECT")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_INFECT").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td></td>")
                AssStrBuild.AppendLine("</tr>")

                AssStrBuild.AppendLine("<tr>")
                ' This row adds bottom padding to every cell so the spacing stays even across all
                ' eight columns.
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Isolation")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;text-align:left;color:red;padding-bottom:10px;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;padding-bottom:10px;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_ISOLATION")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_ISOLATION").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:16%;text-align:center;color:gray;height:20px;border-left:0px solid gray;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("</td>")

                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Restraints")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;text-align:left;color:red;padding-bottom:10px;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;padding-bottom:10px;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_RESTRAINT")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_RESTRAINT").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td></td>")
                AssStrBuild.AppendLine("</tr>")

                AssStrBuild.AppendLine("<tr>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;'>")
                AssStrBuild.AppendLine("Ordering Doctor")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;text-align:left;color:red;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;'>")
                ' NAC_ORDDOCODE is printed exactly as stored; no lookup happens in this method.
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_ORDDOCODE")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_ORDDOCODE").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:16%;text-align:center;color:gray;height:20px;border-left:0px solid gray;'>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;'>")
                AssStrBuild.AppendLine("Consent")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;text-align:left;color:red;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_CONSENTOF")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_CONSENTOF").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td></td>")
                AssStrBuild.AppendLine("</tr>")

                ' Multi-select answers arrive as a pipe-separated list and are rewritten as an
                ' English list. The same steps repeat for orientation, recreation, habits and
                ' presence.
                Dim strVulnerable As String
                AssStrBuild.AppendLine("<tr style=''>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;padding-top:10px;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Vulnerability")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;text-align:left;color:red;padding-top:10px;padding-bottom:10px;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                ' colspan 5 lets the list run across the value, spacer, second label, colon and
                ' second value columns. With the label, colon and trailing cell the row still
                ' totals eight.
                AssStrBuild.AppendLine("<td colspan='5' style='width:20%;text-align:left;padding-top:10px;padding-bottom:10px;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_VULNER")) Then
                    ' Encoding happens before the pipes are replaced. This works because "|" is
                    ' not an HTML special character and passes through HtmlEncode unchanged.
                    strVulnerable = Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_VULNER").ToString.Trim).Replace("|", ", ")
                    ' Worked case "A|B|C": the replace gives "A, B, C". LastIndexOf finds the
                    ' second ", " at index 4, and Insert gives "A, B and , C". The > 0 test skips
                    ' a single item (index -1) and a list whose only separator sits at index 0,
                    ' such as one that began with "|".
                    If strVulnerable.LastIndexOf(", ") > 0 Then
                        strVulnerable = strVulnerable.Insert(strVulnerable.LastIndexOf(", "), " and ")
                    End If

                    ' Collapsing " and , " finishes the join, so "A, B and , C" becomes "A, B and
                    ' C." and "A|B" becomes "A and B.". A single "A" becomes "A.". An empty but
                    ' non-null value still prints "." because only DBNull is tested.
                    strVulnerable = strVulnerable.Replace(" and , ", " and ") + "."
                    AssStrBuild.AppendLine(strVulnerable)
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td></td>")
                AssStrBuild.AppendLine("</tr>")

                AssStrBuild.AppendLine("<tr>")
                AssStrBuild.AppendLine("<td style='vertical-align:middle;width:20%;text-align:left;color:Maroon;'>")
                AssStrBuild.AppendLine("Skin Assessment")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='vertical-align:middle;width:1%;text-align:left;color:red;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='vertical-align:middle;width:40%;text-align:left;'>")
                ' The Braden score is shown as text after a fixed label. No range check or scoring
                ' is done here.
                If Not IsDBNull(IpasDt.Rows(0).Item("NAN_BRADENSCORE")) Then
                    AssStrBuild.AppendLine("Braden Scale" & " - " & Server.HtmlEncode(IpasDt.Rows(0).Item("NAN_BRADENSCORE").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='vertical-align:middle;width:16%;text-align:center;color:gray;height:20px;border-left:0px solid gray;'>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td  style='vertical-align:middle;width:40%;text-align:left;color:Maroon;'>")
                AssStrBuild.AppendLine("Pain Assessment")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='vertical-align:middle;width:1px;text-align:left;'>")
                ' NAN_PAINSCORE is read here without a DBNull test. DBNull converts to an empty
                ' string, so the cell then shows only the red colon.
                AssStrBuild.AppendLine("<font color='red'>:</font> " & Server.HtmlEncode(IpasDt.Rows(0).Item("NAN_PAINSCORE").ToString.Trim))
                AssStrBuild.AppendLine("</td>")
                ' The quote pairs produce colspan="3" in double quotes, unlike the single-quoted
                ' attributes elsewhere. HTML accepts both.
                AssStrBuild.AppendLine("<td colspan=" & """" & "3" & """" & "  style='vertical-align:middle;width:5px;text-align:left;'>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("</tr>")

                AssStrBuild.AppendLine("<tr>")
                ' This full-width row holds a nested table of reference images, so the image
                ' layout does not affect the eight-column grid around it.
                AssStrBuild.AppendLine("<td colspan=" & """" & "8" & """" & " style='vertical-align:middle;width:20%;text-align:left;padding:10px;'>")
                AssStrBuild.AppendLine("<table style='width:100%'>")
                AssStrBuild.AppendLine("<tr>")
                AssStrBuild.AppendLine("<td colspan=" & """" & "6" & """" & ">")
                AssStrBuild.AppendLine("<span style='color:#C71585;border-bottom:1px dashed gray;'>" + "Reference image for analyzing Pain Scores" + "</span><br /><br /> ")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("</tr>")
                AssStrBuild.AppendLine("<tr>")

                ' The post-test Do loop runs for I = 0 through 5 and emits six images, 0.png to
                ' 5.png, from ../PR/PainScores/. That path is resolved relative to the page's URL.
                Dim I As Integer = 0
                Dim PainScoreImage As String
                Do
                    AssStrBuild.AppendLine("<td>")
                    If Not IsDBNull(IpasDt.Rows(0).Item("NAN_PAINSCORE")) Then
                        ' Val reads the leading number in the text. A score of "3" shows 3.png at
                        ' full opacity and dims the other five to 40%. Text with no leading digits
                        ' gives 0 and highlights 0.png. A value such as "2.5" matches no image, so
                        ' all six stay dimmed.
                        If Val(IpasDt.Rows(0).Item("NAN_PAINSCORE").ToString.Trim) = I Then
                            PainScoreImage = "../PR/PainScores/" + I.ToString.Trim + ".png"
                            AssStrBuild.AppendLine("<img style='vertical-align:middle;' src='" & PainScoreImage & "' />")
                        Else
                            PainScoreImage = "../PR/PainScores/" + I.ToString.Trim + ".png"
                            ' opacity serves standard browsers, and filter: alpha is the older
                            ' Internet Explorer way of writing the same 40% fade.
                            AssStrBuild.AppendLine("<img style='vertical-align:middle;opacity: 0.4;filter: alpha(opacity=40);' src='" & PainScoreImage & "' />")

                        End If
                    Else
                        ' With no pain score stored, every image is dimmed, so no value is
                        ' suggested.
                        PainScoreImage = "../PR/PainScores/" + I.ToString.Trim + ".png"
                        AssStrBuild.AppendLine("<img style='vertical-align:middle;opacity: 0.4;filter: alpha(opacity=40);' src='" & PainScoreImage & "' />")
                    End If
                    AssStrBuild.AppendLine("</td>")
                    I = I + 1
                Loop While I <= 5

                AssStrBuild.AppendLine("</tr>")
                AssStrBuild.AppendLine("</table>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("</tr>")

                Dim strOrient As String

                AssStrBuild.AppendLine("<tr style=''>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;padding-top:10px;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Neurological Status")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;text-align:left;color:red;padding-top:10px;padding-bottom:10px;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                ' The value spans two columns here because the Glasgow score below puts its colon
                ' inside the value cell instead of a separate colon cell. The row still totals
                ' eight columns.
                AssStrBuild.AppendLine("<td colspan=" & """" & "2" & """" & " style='width:20%;text-align:left;padding-top:10px;padding-bottom:10px;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_ORIENTEDTO")) Then
                    ' Orientation uses the same pipe-to-list steps as vulnerability, so "A|B"
                    ' prints as "A and B.".
                    strOrient = Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_ORIENTEDTO").ToString.Trim).Replace("|", ", ")
                    If strOrient.LastIndexOf(", ") > 0 Then
                        strOrient = strOrient.Insert(strOrient.LastIndexOf(", "), " and ")
                    End If

                    strOrient = strOrient.Replace(" and , ", " and ") + "."
                    AssStrBuild.AppendLine(strOrient)
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='vertical-align:middle;width:16%;text-align:center;color:gray;height:20px;border-left:0px solid gray;'>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='vertical-align:middle;width:20%;text-align:left;color:Maroon;'>")
                AssStrBuild.AppendLine("Glasgow&nbsp;Coma&nbsp;Scale")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='vertical-align:middle;width:1%;text-align:left;'>")
                ' The coma score is printed as stored, with no range check. When it is missing the
                ' cell shows ": --", with the colon included.
                If Not IsDBNull(IpasDt.Rows(0).Item("NAN_COMASCORE")) Then
                    AssStrBuild.AppendLine("<span style='padding-top:5px;'><font color='red'> : </font>" & Server.HtmlEncode(IpasDt.Rows(0).Item("NAN_COMASCORE").ToString.Trim) & "</span> ")
                Else
                    AssStrBuild.AppendLine(": --")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td  style=''>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("</tr>")

                AssStrBuild.AppendLine("<tr style=''>")
                ' From here, several rows merge label and colon into one two-column label cell.
                ' The value cell then carries its own red colon, so the missing-value text is ":
                ' --" rather than "--".
                AssStrBuild.AppendLine("<td colspan='2' style='width:20%;text-align:left;color:Maroon;padding-top:10px;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Nutritional&nbsp;Assessment&nbsp;")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td  colspan='4' style='width:1%;text-align:left;padding-top:10px;padding-bottom:10px;'>")
                ' Only NAC_NUTRITYPE is tested. NAC_NUTRICAT and NAC_NUTRICATREM are appended even
                ' when DBNull, which prints as empty text: a stored type "X" with nothing else
                ' shows "X -  - ".
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_NUTRITYPE")) Then
                    AssStrBuild.AppendLine("<font color='red'>&nbsp;:  </font> &nbsp;" & Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_NUTRITYPE").ToString.Trim) & " - " & Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_NUTRICAT").ToString.Trim) & " - " & Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_NUTRICATREM").ToString.Trim))
                Else
                    AssStrBuild.AppendLine(": --")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style=''>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td></td>")
                AssStrBuild.AppendLine("</tr>")

                AssStrBuild.AppendLine("<tr>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Feed")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;color:red;text-align:left;padding-bottom:10px;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;padding-bottom:10px;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_FEED")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_FEED").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:16%;text-align:center;color:gray;height:20px;border-left:0px solid gray;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("</td>")

                ' The second label spans two columns and the row has no trailing empty cell, so it
                ' still fills eight columns.
                AssStrBuild.AppendLine("<td colspan=" & """" & "2" & """" & " style='text-align:left;color:Maroon;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Personal Hygiene")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;color:red;text-align:left;padding-bottom:10px;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;padding-bottom:10px;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_HYGIENE")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_HYGIENE").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("</tr>")

                AssStrBuild.AppendLine("<tr>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;color:Maroon;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Elimination Need")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:1%;color:red;text-align:left;padding-bottom:10px;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:20%;text-align:left;padding-bottom:10px;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_ELIMINATION")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_ELIMINATION").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:16%;text-align:center;color:gray;height:20px;border-left:0px solid gray;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("</td>")
                ' Rehabilitation pattern uses the same two-column label layout as personal
                ' hygiene, with a wider 30% value cell for longer text.
                AssStrBuild.AppendLine("<td colspan=" & """" & "2" & """" & " style='text-align:left;color:Maroon;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Rehabilitation Pattern")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='color:red;text-align:left;padding-bottom:10px;'>")
                AssStrBuild.AppendLine(":")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style='width:30%;text-align:left;padding-bottom:10px;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_REHABPATTERN")) Then
                    AssStrBuild.AppendLine(Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_REHABPATTERN").ToString.Trim))
                Else
                    AssStrBuild.AppendLine("--")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("</tr>")

                AssStrBuild.AppendLine("<tr style=''>")
                AssStrBuild.AppendLine("<td colspan='2' style='width:20%;text-align:left;color:Maroon;padding-top:10px;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Recording")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td  colspan='4' style='width:1%;text-align:left;padding-top:10px;padding-bottom:10px;'>")
                ' Only NAC_VITALS decides whether the row is filled. NAC_FLUIDBAL is appended
                ' without a DBNull test, so it can show as "[ Fluid Balance -  ]".
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_VITALS")) Then
                    AssStrBuild.AppendLine("<font color='red'>&nbsp;:  </font> &nbsp;" & "[ Vital Signs - " & Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_VITALS").ToString.Trim) & " ] and " & "[ Fluid Balance - " & Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_FLUIDBAL").ToString.Trim) & " ]")
                Else
                    AssStrBuild.AppendLine(": --")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style=''>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td></td>")
                AssStrBuild.AppendLine("</tr>")

                Dim strRecreation As String

                AssStrBuild.AppendLine("<tr style=''>")
                AssStrBuild.AppendLine("<td colspan='2' style='width:20%;text-align:left;color:Maroon;padding-top:10px;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Recreational/Facilities")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td  colspan='4' style='width:1%;text-align:left;padding-top:10px;padding-bottom:10px;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_RECREATION")) Then
                    ' Recreation answers use the same pipe-to-list join. The red colon is prefixed
                    ' here because the label cell spans two columns.
                    strRecreation = Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_RECREATION").ToString.Trim).Replace("|", ", ")
                    If strRecreation.LastIndexOf(", ") > 0 Then
                        strRecreation = strRecreation.Insert(strRecreation.LastIndexOf(", "), " and ")
                    End If
                    strRecreation = strRecreation.Replace(" and , ", " and ") + "."
                    AssStrBuild.AppendLine("<font color='red'>&nbsp;:  </font> &nbsp;" & strRecreation)
                Else
                    AssStrBuild.AppendLine(": --")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style=''>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td></td>")
                AssStrBuild.AppendLine("</tr>")
                Dim strHabit As String
                AssStrBuild.AppendLine("<tr style=''>")
                AssStrBuild.AppendLine("<td colspan='2' style='width:20%;text-align:left;color:Maroon;padding-top:10px;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Habits/Addictions")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td  colspan='4' style='width:1%;text-align:left;padding-top:10px;padding-bottom:10px;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_HABITS")) Then
                    ' Habits use the same join as recreation. For example, "A|B|C" prints as "A, B
                    ' and C.".
                    strHabit = Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_HABITS").ToString.Trim).Replace("|", ", ")
                    If strHabit.LastIndexOf(", ") > 0 Then
                        strHabit = strHabit.Insert(strHabit.LastIndexOf(", "), " and ")
                    End If
                    strHabit = strHabit.Replace(" and , ", " and ") + "."
                    AssStrBuild.AppendLine("<font color='red'>&nbsp;:  </font> &nbsp;" & strHabit)
                Else
                    AssStrBuild.AppendLine(": --")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style=''>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td></td>")
                AssStrBuild.AppendLine("</tr>")
                Dim strPresence As String
                AssStrBuild.AppendLine("<tr style=''>")
                AssStrBuild.AppendLine("<td colspan='2' style='width:20%;text-align:left;color:Maroon;padding-top:10px;padding-bottom:10px;'>")
                AssStrBuild.AppendLine("Presence of")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td  colspan='4' style='width:1%;text-align:left;padding-top:10px;padding-bottom:10px;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_PRESENCEOF")) Then
                    ' Presence uses the same join, but the result goes into a nested table with
                    ' its own colon cell instead of inline text.
                    strPresence = Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_PRESENCEOF").ToString.Trim).Replace("|", ", ")
                    If strPresence.LastIndexOf(", ") > 0 Then
                        strPresence = strPresence.Insert(strPresence.LastIndexOf(", "), " and ")
                    End If
                    strPresence = strPresence.Replace(" and , ", " and ") + "."
                    AssStrBuild.AppendLine("<table style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                    AssStrBuild.AppendLine("<tr style=''>")
                    AssStrBuild.AppendLine("<td class='TableData' style='text-align:left;color:red;'>" + "&nbsp;:&nbsp;" + "</td>")
                    AssStrBuild.AppendLine("<td class='TableData' style='text-align:left;'>" + strPresence + "</td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("</table>")
                Else
                    AssStrBuild.AppendLine(": --")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td style=''>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td></td>")
                AssStrBuild.AppendLine("</tr>")

                ' Valuables, health education and referrals each add a full-width row only when
                ' the main column has non-blank text. Their colspan of 8 matches the grid width.
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_VALUABLES")) AndAlso IpasDt.Rows(0).Item("NAC_VALUABLES").ToString.Trim.Length > 0 Then
                    AssStrBuild.AppendLine("<tr>")
                    AssStrBuild.AppendLine("<td colspan=" & """" & "8" & """" & " style='vertical-align:middle;width:20%;text-align:left;'>")
                    AssStrBuild.AppendLine("<table style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                    AssStrBuild.AppendLine("<tr >")
                    AssStrBuild.AppendLine("<td class='TableData' style='text-align:left;width:50%;font-weight:bold;font-size:12px;color:Maroon;'><span style='border-bottom:1px solid silver;'>" + "Valuables if any" + "</span></td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("<tr style=''>")
                    AssStrBuild.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;color:navy;'>" + Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_VALUABLES").ToString.Trim) + "</td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("</table>")
                    AssStrBuild.AppendLine("</td>")
                    AssStrBuild.AppendLine("</tr>")
                End If
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_EDUCATE")) AndAlso IpasDt.Rows(0).Item("NAC_EDUCATE").ToString.Trim.Length > 0 Then
                    AssStrBuild.AppendLine("<tr>")
                    AssStrBuild.AppendLine("<td colspan=" & """" & "8" & """" & " style='vertical-align:middle;width:20%;text-align:left;'>")
                    AssStrBuild.AppendLine("<table style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                    AssStrBuild.AppendLine("<tr >")
                    AssStrBuild.AppendLine("<td class='TableData' style='text-align:left;width:50%;font-weight:bold;font-size:12px;color:Maroon;'><span style='border-bottom:1px solid silver;'>" + "Health Education (Patients & Relatives)" + "</span></td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("<tr style=''>")
                    AssStrBuild.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;color:navy;'>" + Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_EDUCATE").ToString.Trim) + "</td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("<tr style=''>")
                    ' NAC_EDUCATEREM is shown under the education text without its own DBNull or
                    ' blank test, so it can render as an empty cell.
                    AssStrBuild.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;'>" + Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_EDUCATEREM").ToString.Trim) + "</td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("</table>")
                    AssStrBuild.AppendLine("</td>")
                    AssStrBuild.AppendLine("</tr>")
                End If
                If Not IsDBNull(IpasDt.Rows(0).Item("NAC_REFERAL")) AndAlso IpasDt.Rows(0).Item("NAC_REFERAL").ToString.Trim.Length > 0 Then
                    AssStrBuild.AppendLine("<tr>")
                    AssStrBuild.AppendLine("<td colspan=" & """" & "8" & """" & " style='vertical-align:middle;width:20%;text-align:left;'>")
                    AssStrBuild.AppendLine("<table style='width:100%;margin-top:10px;margin-bottom:10px;'>")
                    AssStrBuild.AppendLine("<tr >")
                    AssStrBuild.AppendLine("<td class='TableData' style='text-align:left;width:50%;font-weight:bold;font-size:12px;color:Maroon;'><span style='border-bottom:1px solid silver;'>" + "Referals / Treatment reports of other institution" + "</span></td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("<tr style=''>")
                    AssStrBuild.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;color:navy;'>" + Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_REFERAL").ToString.Trim) + "</td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("<tr style=''>")
                    ' NAC_REFDET, like the education remark, is printed without a separate check
                    ' and becomes empty text when DBNull.
                    AssStrBuild.AppendLine("<td colspan='2' class='TableData' style='width:50%;font-weight:bold;font-size:12px;text-align:left;'>" + Server.HtmlEncode(IpasDt.Rows(0).Item("NAC_REFDET").ToString.Trim) + "</td>")
                    AssStrBuild.AppendLine("</tr>")
                    AssStrBuild.AppendLine("</table>")
                    AssStrBuild.AppendLine("</td>")
                    AssStrBuild.AppendLine("</tr>")
                End If
                AssStrBuild.AppendLine("<tr>")
                ' The entered-user row closes the grid. Its two-column label and four-column value
                ' follow the same layout as the merged-label rows above.
                AssStrBuild.AppendLine("<td colspan=" & """" & "2" & """" & " class='TableData' style='text-align:left;width:50%;font-weight:bold;font-size:12px;color:Black;'><span style='border-bottom:1px solid silver;'>Entered User</span>")
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td colspan=" & """" & "4" & """" & " style='vertical-align:middle;width:20%;text-align:left;'>")
                If Not IsDBNull(IpasDt.Rows(0).Item("USER_NAME")) Then
                    AssStrBuild.AppendLine("<font color='red'>&nbsp;:  </font> &nbsp;" + "<font weight= 'bold'>" + Server.HtmlEncode(IpasDt.Rows(0).Item("USER_NAME").ToString.Trim) + " </font>")
                Else
                    AssStrBuild.AppendLine(": --")
                End If
                AssStrBuild.AppendLine("</td>")
                AssStrBuild.AppendLine("<td></td>")
                AssStrBuild.AppendLine("</tr>")
                ' The grid table is opened and closed only inside the row-exists branch, so the
                ' no-row case emits no table at all.
                AssStrBuild.AppendLine("</table>")
            End If


            ' This closes the div opened in either AdditionalInfo branch, so open and close tags
            ' balance on every path.
            AssStrBuild.AppendLine("</div>")

            ' The whole built block replaces [DetailsLink] in one step, after the patient info and
            ' additional info placeholders have already been filled.
            ipAssessmentHtml = ipAssessmentHtml.Replace("[DetailsLink]", AssStrBuild.ToString())

            ' InnerHtml takes the string as raw markup. That is why database values were encoded
            ' above: stored text cannot become tags on the page.
            PatientRecordDiv.InnerHtml = ipAssessmentHtml

        Catch ex As Exception

            ' A new GenFunction is created because the instance declared in the Try block is not
            ' in scope in the Catch.
            Dim fun As New GenFunction

            ' The log entry combines the method name from reflection, the exception message and
            ' the raw URL, including any query string. The exception is not rethrown, so the
            ' caller sees no error and PatientRecordDiv is not set by this call.
            Call fun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub
End Class
