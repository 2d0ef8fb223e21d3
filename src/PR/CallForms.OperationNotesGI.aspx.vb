#Region " Imports "
Imports System
Imports System.Data
Imports System.Text
Imports System.Web
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Globalization
#End Region

Partial Public Class PR_CallFroms
    Inherits System.Web.UI.Page

#Region " Private Methods "

    ''' <summary>
    ''' Builds the operation-notes page for one operation by reading the OperationNotesGI.htm
    ''' template and replacing its bracketed placeholders one by one. Each section with no data has
    ''' its placeholders blanked and a client script queued to hide its table. The mode argument
    ''' only picks the patient-info header: "OP" and "IP" pass through, and any other value,
    ''' including the default, passes an empty string.
    ''' </summary>
    Private Sub OperationNotesForGI(Optional mode As String = "")

        ' Created outside the Try because the Catch block needs it for logging, as well as the
        ' date formatting further down.
        Dim objGen As New GenFunction

        Try

            Dim OTDataTable As DataTable = New DataTable

            ' Reused in turn to build the scrub nurse, circulating nurse, anesthesiologist and
            ' anaesthesia lists. It must be cleared before each new list, or the next list would
            ' start with the previous names and a separator.
            Dim docname As String = ""
            Dim objOperationNotesBLL As New OperationNotesBLL
            Dim ScrubDataTable As DataTable = New DataTable
            Dim SurgeonDataTable As DataTable = New DataTable
            Dim ProcedureDataTable As DataTable = New DataTable
            Dim TypeOfOpDataTable As DataTable = New DataTable
            Dim AssistantsString As String = ""
            Dim SurgeonString As String = ""
            Dim Procedure As String = ""
            Dim Operation As String = ""
            ' Collects the wound closure table, which is only built when closure rows exist.
            Dim ClosureHtml As New StringBuilder
            Dim imgs As New StringBuilder
            Dim path As String
            Dim file As System.IO.FileInfo
            Dim sr As System.IO.StreamReader
            Dim html As String
            Dim inc As Integer

            ' The template is read from the Html folder under the application root, so
            ' OperationNotesGI.htm must be deployed there.
            path = Server.MapPath("~") & "\Html\"
            file = New System.IO.FileInfo(path + "OperationNotesGI.htm")
            sr = file.OpenText()

            ' The template text is HTML-decoded before any placeholder is replaced. Any encoded
            ' markup in the file therefore arrives in the page as real markup.
            html = Server.HtmlDecode(sr.ReadToEnd)
            sr.Close()
            objGen.HospitalInformation(html, "")
            If mode = "OP" Then
                html = html.Replace("[tableIPPatientInfo]", generateOPPatientInfoForOPNotes("OP"))
            ElseIf mode = "IP" Then
                html = html.Replace("[tableIPPatientInfo]", generateOPPatientInfoForOPNotes("IP"))
            Else
                html = html.Replace("[tableIPPatientInfo]", generateOPPatientInfoForOPNotes(""))
            End If

            ' The main operation record is looked up by the PT_NO and OT_CODE request values.
            ' Every field read below comes from row 0 only, and the whole page depends on at least
            ' one row coming back.
            OTDataTable = objOperationNotesBLL.GetOperationNotes(Request("PT_NO"), Request("OT_CODE"), "", "", "", "", "")

            If OTDataTable.Rows.Count > 0 Then
                ' The surgery date is formatted with the invariant culture, so it always renders
                ' as day/month/year, for example 05/03/2024, whatever the server culture is.
                html = html.Replace("[SurgDate]", CDate(OTDataTable.Rows.Item(0).Item("ot_date")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture))

                ' This table feeds both the surgeon and assistant lists here and the Prepared By
                ' section near the end.
                SurgeonDataTable = objOperationNotesBLL.GetOperationNotesSurgeon(Request("OT_CODE"))
                If SurgeonDataTable.Rows.Count > 0 Then

                    For Each SurgeonValue As DataRow In SurgeonDataTable.Rows

                        ' Each row is sorted by its SURGASST value: 2 goes to the surgeon list, 3
                        ' to the assistant list, and rows with any other value are left out of
                        ' both.
                        If SurgeonValue("SURGASST") = 2 Then
                            If SurgeonString <> "" Then
                                SurgeonString = SurgeonString & ", "
                            End If
                            ' Each entry is "Dr." followed by the name, two spaces and the
                            ' qualification. For example, two surgeon rows give "Dr.A  MS, Dr.B
                            ' MS".
                            SurgeonString = SurgeonString & "Dr." & SurgeonValue("ASST_NAME") & "  " & SurgeonValue("DOC_QUAL")
                        ElseIf SurgeonValue("SURGASST") = 3 Then
                            If AssistantsString <> "" Then
                                AssistantsString = AssistantsString & ", "
                            End If
                            AssistantsString = AssistantsString & "Dr." & SurgeonValue("ASST_NAME") & "  " & SurgeonValue("DOC_QUAL")
                        End If

                    Next
                End If

                ProcedureDataTable = objOperationNotesBLL.GetNameofProcedure(Request("PT_NO"), Request("OT_CODE"), "")
                If ProcedureDataTable.Rows.Count > 0 Then

                    For Each ProcedureValue As System.Data.DataRow In ProcedureDataTable.Rows
                        If Procedure <> "" Then
                            Procedure = Procedure & ","
                        End If
                        ' A null procedure name adds an empty string but the comma is still added.
                        ' Rows "A", null, "B" therefore produce "A,,B". Procedures are joined with
                        ' a bare comma, while the people lists use a comma and a space.
                        Procedure = Procedure & IIf(IsDBNull(ProcedureValue("PROCEDURENAME")), "", ProcedureValue("PROCEDURENAME"))
                    Next
                End If
                ' The heading is only written when at least one procedure name was found.
                ' Otherwise the heading and value placeholders are blanked and the client is told
                ' to hide the procedure table.
                If Procedure <> "" Then
                    html = html.Replace("[Head Procedure]", "<span class='SubHeadStyle'>Name of Procedure(s)</span>")
                    html = html.Replace("[Procedure Name]", Procedure)
                Else
                    html = html.Replace("[Head Procedure]", "")
                    html = html.Replace("[Procedure Name]", "")
                    RunScript("$('#tablprocedure').hide();", True)
                End If

                TypeOfOpDataTable = objOperationNotesBLL.GetTypeofOperation(Request("PT_NO"), Request("OT_CODE"), "")
                If TypeOfOpDataTable.Rows.Count > 0 Then

                    For Each TypeOfOpValue As System.Data.DataRow In TypeOfOpDataTable.Rows

                        If Operation <> "" Then
                            Operation = Operation & ","
                        End If
                        ' Operation types are joined the same way as procedure names:
                        ' comma-separated, with nulls contributing an empty entry.
                        Operation = Operation & IIf(IsDBNull(TypeOfOpValue("OPERATIONTYPE")), "", TypeOfOpValue("OPERATIONTYPE"))
                    Next
                End If
                If Operation <> "" Then
                    html = html.Replace("[Head Type Of Operation]", "<span class='SubHeadStyle'>Type of Operation</span>")
                    ' The template keeps the colon after the Type of Operation heading as its own
                    ' [:] placeholder, so the colon disappears together with the heading when
                    ' there is no operation type.
                    html = html.Replace("[:]", ":")
                    html = html.Replace("[OperationType]", Operation)
                Else
                    html = html.Replace("[Head Type Of Operation]", "")
                    html = html.Replace("[:]", "")
                    html = html.Replace("[OperationType]", "")
                End If

                If SurgeonString <> "" Then
                    html = html.Replace("[Head Surgeon]", "<span class='SubHeadStyle'>Surgeon(s)</span>")
                    html = html.Replace("[Surgeon]", SurgeonString)
                Else
                    html = html.Replace("[Head Surgeon]", "")
                    html = html.Replace("[Surgeon]", "")
                    RunScript("$('#TblSurgeon').hide();", True)
                End If
                If AssistantsString <> "" Then
                    html = html.Replace("[Head Assistants]", "<span class='SubHeadStyle'>Assistant(s)</span>")
                    html = html.Replace("[Assistants]", AssistantsString)
                Else
                    html = html.Replace("[Head Assistants]", "")
                    html = html.Replace("[Assistants]", "")
                    RunScript("$('#TblAssistants').hide();", True)
                End If
                ' The combined Operating Surgeon(s) section appears only when both lists are
                ' non-empty. It joins them surgeons first, for example "Dr.A  MS, Dr.B  MBBS". If
                ' either list is empty the whole section is hidden, even when the other list has
                ' names.
                If AssistantsString <> "" And SurgeonString <> "" Then
                    html = html.Replace("[Head Operating Surgeon]", "<span class='SubHeadStyle'>Operating Surgeon(s)</span>")
                    html = html.Replace("[OperatingSurgeon]", SurgeonString + ", " + AssistantsString)
                Else
                    html = html.Replace("[Head Operating Surgeon]", "")
                    html = html.Replace("[OperatingSurgeon]", "")
                    RunScript("$('#Tbloperatingsurgeon').hide();", True)
                End If
                ' The same table variable is reused for the scrub nurse, circulating nurse,
                ' anesthesiologist, anaesthesia and wound closure lookups. Each lookup overwrites
                ' the previous result, which is no longer needed.
                ScrubDataTable = objOperationNotesBLL.GetScrubNurse(Request("OT_CODE"))
                If ScrubDataTable.Rows.Count > 0 Then

                    For Each ScrubValue As DataRow In ScrubDataTable.Rows
                        If docname <> "" Then
                            docname = docname & ", "
                        End If
                        docname = docname & ScrubValue("SCRUBNURSENAME")
                    Next
                End If

                If docname <> "" Then
                    html = html.Replace("[Head Scrub]", "<span class='SubHeadStyle'>Scrub Nurse(s)</span>")
                    html = html.Replace("[Scrub]", docname)
                Else
                    html = html.Replace("[Head Scrub]", "")
                    html = html.Replace("[Scrub]", "")
                    RunScript("$('#TblScrub').hide();", True)
                End If
                ' Cleared so the circulating nurse list does not start with the scrub nurse names.
                docname = ""
                ScrubDataTable = objOperationNotesBLL.GetCirculatingNurse(Request("OT_CODE"))
                If ScrubDataTable.Rows.Count > 0 Then

                    For Each ScrubValue As DataRow In ScrubDataTable.Rows
                        If docname <> "" Then
                            docname = docname & ", "
                        End If
                        docname = docname & ScrubValue("CIRCULATINGENAME")
                    Next
                End If

                If docname <> "" Then
                    html = html.Replace("[Head Circulating]", "<span class='SubHeadStyle'>Circulating Nurse(s)</span>")
                    html = html.Replace("[Circulating]", docname)
                Else
                    html = html.Replace("[Head Circulating]", "")
                    html = html.Replace("[Circulating]", "")
                    RunScript("$('#TblCirculating').hide();", True)
                End If

                docname = ""
                ScrubDataTable = objOperationNotesBLL.GetAnesthesiologists(Request("OT_CODE"))
                If ScrubDataTable.Rows.Count > 0 Then

                    For Each ScrubValue As DataRow In ScrubDataTable.Rows
                        If docname <> "" Then
                            docname = docname & ", "
                        End If
                        docname = docname & ScrubValue("ANEASTH_NAME")
                    Next
                End If

                If docname <> "" Then
                    html = html.Replace("[Head Anesthesiologist]", "<span class='SubHeadStyle'>Anesthesiologist(s)</span>")
                    html = html.Replace("[Anesthesiologist]", docname)
                Else
                    html = html.Replace("[Head Anesthesiologist]", "")
                    html = html.Replace("[Anesthesiologist]", "")
                    RunScript("$('#TblAnasthasiologist').hide();", True)
                End If

                ' A null start or end time leaves that field blank but hides nothing. Only the
                ' start time string is trimmed after formatting.
                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("OTSTARTTIME")) Then
                    html = html.Replace("[Start Time]", objGen.GetDateString(CDate(OTDataTable.Rows.Item(0).Item("OTSTARTTIME")), "dd/MM/yyyy hh:mm:ss tt").Trim())
                Else
                    html = html.Replace("[Start Time]", "")
                End If

                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("OTENDTIME")) Then
                    html = html.Replace("[End Time]", objGen.GetDateString(CDate(OTDataTable.Rows.Item(0).Item("OTENDTIME")), "dd/MM/yyyy hh:mm:ss tt"))
                Else
                    html = html.Replace("[End Time]", "")
                End If

                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("PREOPER")) Then
                    ' The diagnosis counts as missing both when it is null and when it is only
                    ' whitespace. Both cases blank the placeholders and hide the table, and this
                    ' one also removes the TableData class first. The late-bound trim call relies
                    ' on the column holding a string.
                    If OTDataTable.Rows.Item(0).Item("PREOPER").trim <> "" Then
                        html = html.Replace("[Head PreOperativeDiag]", "<span class='SubHeadStyle'>Preoperative Diagnosis</span>")
                        ' Free-text clinical fields are HTML-encoded before insertion, so
                        ' characters such as < or & show as text rather than markup.
                        html = html.Replace("[PreOperativeDiag]", Server.HtmlEncode(CType(OTDataTable.Rows.Item(0).Item("PREOPER"), String)))
                    Else
                        html = html.Replace("[Head PreOperativeDiag]", "")
                        html = html.Replace("[PreOperativeDiag]", "")
                        RunScript("$('#TblPreOperativeDiag').removeClass('TableData');$('#TblPreOperativeDiag').hide();", True)
                    End If
                Else
                    html = html.Replace("[Head PreOperativeDiag]", "")
                    html = html.Replace("[PreOperativeDiag]", "")
                    RunScript("$('#TblPreOperativeDiag').removeClass('TableData');$('#TblPreOperativeDiag').hide();", True)
                End If

                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("POSTOPER")) Then
                    If OTDataTable.Rows.Item(0).Item("POSTOPER").trim <> "" Then
                        html = html.Replace("[Head PostOperativeDiag]", "<span class='SubHeadStyle'>Postoperative Diagnosis</span>")
                        html = html.Replace("[PostOperativeDiag]", Server.HtmlEncode(CType(OTDataTable.Rows.Item(0).Item("POSTOPER"), String)))

                    Else
                        html = html.Replace("[Head PostOperativeDiag]", "")
                        html = html.Replace("[PostOperativeDiag]", "")
                        RunScript("$('#TblPostOperativeDiag').hide();", True)
                    End If
                Else
                    html = html.Replace("[Head PostOperativeDiag]", "")
                    html = html.Replace("[PostOperativeDiag]", "")
                    RunScript("$('#TblPostOperativeDiag').hide();", True)
                End If

                docname = ""
                ' Anaesthesia types are joined with ", " from the AS_DESC column, following the
                ' same pattern as the nurse lists.
                ScrubDataTable = objOperationNotesBLL.GetAnaesthesia(Request("OT_CODE"))
                If ScrubDataTable.Rows.Count > 0 Then

                    For Each ScrubValue As DataRow In ScrubDataTable.Rows
                        If docname <> "" Then
                            docname = docname & ", "
                        End If
                        docname = docname & ScrubValue("AS_DESC")
                    Next
                End If

                If docname <> "" Then
                    html = html.Replace("[Head TypeAnaesthesia]", "<span class='SubHeadStyle'>Type of Anesthesia</span>")
                    html = html.Replace("[TypeAnaesthesia]", docname)
                Else
                    html = html.Replace("[Head TypeAnaesthesia]", "")
                    html = html.Replace("[TypeAnaesthesia]", "")
                    RunScript("$('#TblTypeAnaesthesia').hide();", True)
                End If
                ' Intra-operative investigations are hidden only when the column is null. An empty
                ' or whitespace-only value still shows the heading.
                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("Intra_desc")) Then
                    html = html.Replace("[Head IntraOperative]", "<span class='SubHeadStyle'>Intra Operative Investigations</span>")
                    html = html.Replace("[IntraOperative]", Server.HtmlEncode(CType(OTDataTable.Rows.Item(0).Item("Intra_desc"), String)))
                Else
                    html = html.Replace("[Head IntraOperative]", "")
                    html = html.Replace("[IntraOperative]", "")
                    RunScript("$('#TblIntraOperative').hide();", True)
                End If
                ' Val turns the value into a number and the string "0.00" is converted to a number
                ' for the comparison, so the section shows only for a non-zero amount. For
                ' example, "250" shows 250 and "0" hides the section; the original column text is
                ' what gets displayed.
                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("ESTBLOODLOSS")) AndAlso Val(OTDataTable.Rows.Item(0).Item("ESTBLOODLOSS")) <> "0.00" Then
                    html = html.Replace("[Head Estimated Blood Loss]", "<span class='SubHeadStyle'>Estimated Blood Loss</span>")
                    html = html.Replace("[Estimated Blood Loss]", CType(OTDataTable.Rows.Item(0).Item("ESTBLOODLOSS"), String))
                Else
                    html = html.Replace("[Head Estimated Blood Loss]", "")
                    html = html.Replace("[Estimated Blood Loss]", "")
                    RunScript("$('#TablEstimatedbloodloss').hide();", True)
                End If
                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("BLOODTRUNITS")) AndAlso Val(OTDataTable.Rows.Item(0).Item("BLOODTRUNITS")) <> "0.00" Then
                    html = html.Replace("[Head No of Units]", "<span class='SubHeadStyle'>No of Units Transfused</span>")
                    html = html.Replace("[NoofUnitsTransfused]", CType(OTDataTable.Rows.Item(0).Item("BLOODTRUNITS"), String))
                Else
                    html = html.Replace("[Head No of Units]", "")
                    html = html.Replace("[NoofUnitsTransfused]", "")
                    RunScript("$('#Tablunits').hide();", True)
                End If
                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("BG_ALIAS")) Then
                    html = html.Replace("[Head Blood Group]", "<span class='SubHeadStyle'>Blood Group</span>")
                    html = html.Replace("[Bloodgroup]", CType(OTDataTable.Rows.Item(0).Item("BG_ALIAS"), String))
                Else
                    html = html.Replace("[Head Blood Group]", "")
                    html = html.Replace("[Bloodgroup]", "")
                    RunScript("$('#Tblbloodgroup').hide();", True)
                End If

                ' Hides the specimen table as soon as the description is null. The specimen block
                ' further down makes the same check again when filling its placeholders.
                If IsDBNull(OTDataTable.Rows.Item(0).Item("Speci_desc")) Then RunScript("$('#TblSpecimen').hide();", True)

                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("OPRPROCEDURE")) Then
                    If OTDataTable.Rows.Item(0).Item("OPRPROCEDURE").trim <> "" Then
                        html = html.Replace("[Head OperativeProcedure]", "<span class='SubHeadStyle'>Operative Procedure</span>")
                        html = html.Replace("[OperativeProcedure]", Server.HtmlEncode(CType(OTDataTable.Rows.Item(0).Item("OPRPROCEDURE"), String)))
                    Else
                        html = html.Replace("[Head OperativeProcedure]", "")
                        html = html.Replace("[OperativeProcedure]", "")
                        RunScript("$('#TblOperativeProcedure').hide();", True)
                    End If
                Else
                    html = html.Replace("[Head OperativeProcedure]", "")
                    html = html.Replace("[OperativeProcedure]", "")
                    RunScript("$('#TblOperativeProcedure').hide();", True)
                End If

                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("OPER_FINDINGS")) Then
                    If OTDataTable.Rows.Item(0).Item("OPER_FINDINGS").trim <> "" Then
                        html = html.Replace("[Head Operative Findings]", "<span class='SubHeadStyle'>Operative Findings</span>")
                        html = html.Replace("[Operative Findings]", Server.HtmlEncode(CType(OTDataTable.Rows.Item(0).Item("OPER_FINDINGS"), String)))
                    Else
                        html = html.Replace("[Head Operative Findings]", "")
                        html = html.Replace("[Operative Findings]", "")
                        RunScript("$('#TblOperativeFindings').hide();", True)
                    End If
                Else
                    html = html.Replace("[Head Operative Findings]", "")
                    html = html.Replace("[Operative Findings]", "")
                    RunScript("$('#TblOperativeFindings').hide();", True)
                End If
                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("Speci_desc")) Then
                    html = html.Replace("[Head Specimens]", "<span class='SubHeadStyle'>Specimens</span> ")
                    html = html.Replace("[Specimen]", Server.HtmlEncode(CType(OTDataTable.Rows.Item(0).Item("Speci_desc"), String)))
                Else
                    html = html.Replace("[Head Specimens]", "")
                    html = html.Replace("[Specimen]", "")
                    RunScript("$('#TblSpecimen').hide();", True)
                End If
                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("draintype_desc")) Then
                    ' The drain headings are plain text rather than SubHeadStyle spans. Their
                    ' colons come from the separate [Com] and [Colun] placeholders, so each label
                    ' and its colon vanish together.
                    html = html.Replace("[Head Drain Type]", "Drain Type")
                    html = html.Replace("[Com]", ":")
                    html = html.Replace("[Drain Type]", CType(OTDataTable.Rows.Item(0).Item("draintype_desc"), String))
                Else
                    html = html.Replace("[Head Drain Type]", "")
                    html = html.Replace("[Com]", "")
                    html = html.Replace("[Drain Type]", "")
                End If
                ' A drain count shows only when it is present and numerically non-zero. For
                ' example, "2" prints 2, while "0" or null blanks the label, the colon and the
                ' value.
                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("drain_no")) AndAlso Val(OTDataTable.Rows.Item(0).Item("drain_no")) <> "0.00" Then
                    html = html.Replace("[Head No of Drains]", "No of Drains")
                    html = html.Replace("[Colun]", ":")
                    html = html.Replace("[No of Drains]", CType(OTDataTable.Rows.Item(0).Item("drain_no"), String))
                Else
                    html = html.Replace("[Head No of Drains]", "")
                    html = html.Replace("[Colun]", "")
                    html = html.Replace("[No of Drains]", "")
                End If
                ' Both drain tables are hidden only when there is no drain type and the count
                ' reads as zero. A null count's ToString is empty, and Val turns that into 0,
                ' which equals the converted " 0.00".
                If IsDBNull(OTDataTable.Rows.Item(0).Item("draintype_desc")) And Val(OTDataTable.Rows.Item(0).Item("drain_no").ToString) = " 0.00" Then
                    RunScript("$('#TblDrains').hide();", True)
                    RunScript("$('#TblDrainshead').hide();", True)
                End If


                ScrubDataTable = objOperationNotesBLL.GetWoundClosure(Request("OT_CODE"))
                If ScrubDataTable.Rows.Count > 0 Then

                    ' The closure table gets a header row followed by one numbered row per closure
                    ' record. The running number comes from inc, which starts at 0 and is
                    ' increased before each row, so rows are numbered from 1.
                    ClosureHtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")

                    ClosureHtml.AppendLine("<tr>")
                    ClosureHtml.AppendLine("<td class='TableHead' style='font-weight:bold'>Sl#</td>")
                    ClosureHtml.AppendLine("<td class='TableHead' style='font-weight:bold'>Wound Closure</td>")
                    ClosureHtml.AppendLine("<td class='TableHead' style='font-weight:bold'>Suture Material</td>")
                    ClosureHtml.AppendLine("</tr>")

                    inc = 0

                    For Each ClosureValue As DataRow In ScrubDataTable.Rows
                        inc += 1
                        ClosureHtml.AppendLine("<tr>")
                        ClosureHtml.AppendLine("<td class='TableData'>" & inc & "</td>")

                        ' A null wound or suture description becomes an empty cell rather than
                        ' failing the concatenation.
                        ClosureHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(ClosureValue("Wo_DESC")), "", ClosureValue("Wo_DESC")) & "</td>")

                        ClosureHtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(ClosureValue("SM_DESC")), "", ClosureValue("SM_DESC")) & "</td>")

                        ClosureHtml.AppendLine("</tr>")

                    Next

                    ClosureHtml.AppendLine("</table>")

                    If ClosureHtml.ToString <> "" Then
                        html = html.Replace("[Head WoundDescr]", "<span class='SubHeadStyle'>Closure</span>")
                        html = html.Replace("[WoundDescr]", ClosureHtml.ToString)

                    Else
                        html = html.Replace("[Head WoundDescr]", "")
                        html = html.Replace("[WoundDescr]", "")
                        RunScript("$('#TblWoundDescr').hide();", True)
                    End If
                Else
                    html = html.Replace("[Head WoundDescr]", "")
                    html = html.Replace("[WoundDescr]", "")
                    RunScript("$('#TblWoundDescr').hide();", True)
                End If
                ' The search text includes a leading space, so the template must contain " [Sponge
                ' count & IC]" with that space for the heading to be replaced. The answer is "Yes"
                ' only for the value "Y"; any other non-null value shows "No".
                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("SPONGECHECKYESNO")) Then
                    html = html.Replace(" [Sponge count & IC]", "<span class='SubHeadStyle'>Sponge & Instrument Count Check</span>")
                    html = html.Replace("[Sponge&Instrument]", IIf(OTDataTable.Rows.Item(0).Item("SPONGECHECKYESNO") = "Y", "Yes", "No"))
                Else
                    html = html.Replace(" [Sponge count & IC]", "")
                    html = html.Replace("[Sponge&Instrument]", "")
                    RunScript("$('#TblSponge').hide();", True)
                End If
                If Not IsDBNull(OTDataTable.Rows.Item(0).Item("Remarks")) Then
                    If OTDataTable.Rows.Item(0).Item("Remarks").trim <> "" Then
                        html = html.Replace("[Head Remarks]", "<span class='SubHeadStyle'>Remarks</span>")
                        html = html.Replace("[Remarks]", Server.HtmlEncode(CType(OTDataTable.Rows.Item(0).Item("Remarks"), String)))
                    Else
                        html = html.Replace("[Head Remarks]", "")
                        html = html.Replace("[Remarks]", "")
                        RunScript("$('#TblRemarks').hide();", True)
                    End If
                Else
                    html = html.Replace("[Head Remarks]", "")
                    html = html.Replace("[Remarks]", "")
                    RunScript("$('#TblRemarks').hide();", True)
                End If

                Dim imgstbl As New DataTable
                ' Saved images are looked up by OT_CODE converted through Val. A non-numeric code
                ' becomes 0 instead of raising a conversion error.
                imgstbl = objOperationNotesBLL.GetSavedImages(CLng(Val(Request("OT_CODE"))), 0)
                ' Images are only added when Pt_no passes IsSinglePathSegment, because Pt_no
                ' becomes a folder name in the image path. If the check fails, or there are no
                ' images, the [OperImages] placeholder is simply blanked.
                If imgstbl.Rows.Count > 0 AndAlso IsSinglePathSegment(Request("Pt_no")) Then

                    Dim objHospitalSettings As HospitalSettingsDto = New HospitalSettingsDto()
                    Dim objSettingBLL As SettingsBLL = New SettingsBLL
                    objHospitalSettings = objSettingBLL.GetHospitalSettings()
                    Dim WebImagePath As String = ""
                    imgs.AppendLine("<table class='TableData FS11 ' style='width:100%;'>")

                    For Each dr As DataRow In imgstbl.Rows
                        imgs.AppendLine("<tr>")
                        ' Each image path is built as the configured WebImagePath, then Pt_no,
                        ' Phy_DESC and FILENAME, joined by "/". For example, base/123/Ortho/a.jpg.
                        ' The image source is whatever GetImageDataAsBase64 returns for that path.
                        WebImagePath = objHospitalSettings.WebImagePath & "/" & Request("Pt_no") & "/" & dr("Phy_DESC") & "/" & dr("FILENAME")
                        imgs.AppendLine("<td class='TableData'><img src='" + GetImageDataAsBase64(WebImagePath) + "' /></td>")
                        imgs.AppendLine("</tr>")
                    Next

                    imgs.AppendLine("</table>")

                    If imgs.ToString <> "" Then
                        html = html.Replace("[OperImages]", imgs.ToString)
                    Else
                        html = html.Replace("[OperImages]", "")
                    End If
                Else
                    html = html.Replace("[OperImages]", "")
                End If
                ' The Prepared By section takes the name and qualification from the first surgeon
                ' row only, joined by a single space. It is blank when there are no surgeon rows
                ' or when PrepDocname is null.
                If SurgeonDataTable.Rows.Count > 0 Then

                    If Not IsDBNull(SurgeonDataTable.Rows.Item(0).Item("PrepDocname")) Then
                        html = html.Replace("[Head Prepared By]", "<span class='SubHeadStyle'>Prepared By </span>")
                        html = html.Replace("[PreparedBy]", SurgeonDataTable.Rows.Item(0).Item("PrepDocname") & " " & SurgeonDataTable.Rows.Item(0).Item("PrepDocQual"))
                    Else
                        html = html.Replace("[PreparedBy]", "")
                        html = html.Replace("[Head Prepared By]", "")
                    End If

                Else
                    html = html.Replace("[Head Prepared By]", "")
                    html = html.Replace("[PreparedBy]", "")
                End If

                ' The signature image is requested from AjaxRequest.aspx using the do_code from
                ' the main operation row, so the browser fetches it separately after the page
                ' loads.
                html = html.Replace("[Sign]", "<div style='margin-left: 28px;margin-bottom: 20px;'><img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & OTDataTable.Rows.Item(0).Item("do_code") & "'></div>")
                ' The page content is set only after every placeholder has been handled. An
                ' exception anywhere above therefore leaves PatientRecordDiv untouched.
                PatientRecordDiv.InnerHtml = html

            Else
                ' With no operation record, the toolbar is hidden and a fixed message replaces the
                ' whole notes area; none of the template is used.
                DivPageToolBar.Style.Add("display", "none")
                PatientRecordDiv.InnerHtml = "<div class='cssNoContent'>There is no operation details available.</div>"


            End If

        Catch Ex As Exception
            ' Any failure is logged with the method name, the message and the request URL, and
            ' then swallowed, so the request completes without showing an error.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & Ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, Ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Accepts a value only if it can stand as one folder or file name. It rejects null or empty
    ''' strings, "." and "..", any character that is invalid in a file name, and "/", "\" or ":" in
    ''' any case. For example, "12345" passes, while "a/b" and "..\x" fail.
    ''' </summary>
    Private Shared Function IsSinglePathSegment(value As String) As Boolean
        If String.IsNullOrEmpty(value) OrElse value = "." OrElse value = ".." Then Return False
        Return value.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) < 0 AndAlso value.IndexOfAny(New Char() {"/"c, "\"c, ":"c}) < 0
    End Function

#End Region

End Class
