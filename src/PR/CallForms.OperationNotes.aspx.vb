Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Buffer
Imports System.Web.HttpContext
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Text
Imports System.Data

Partial Class PR_CallFroms
    Inherits System.Web.UI.Page


#Region "Operation Notes"

    ''' <summary>
    ''' Renders one operation note into PatientRecordDiv by filling the OperationNotes.html
    ''' template. Single fields come from the first row of GetOperationNotes. Comma-joined lists and
    ''' HTML tables come from the child lookups keyed by the note code. Each empty section is hidden
    ''' by a jQuery call passed to RunScript. All replacements happen on the local string, which is
    ''' assigned only at the end. If no operation row exists, a no-content message is shown instead
    ''' and the toolbar is hidden.
    ''' </summary>
    Private Sub OperationNotes(Optional ByVal mode As String = "")

        ' Declared outside the Try block so the Catch block can use the same instance for logging.
        Dim objGen As New GenFunction

        Try
            Dim dtBookedOperations As New DataTable
            Dim htmlcontent As String = ""
            Dim objBo As New OperationNotesBLL
            Dim dtList As New DataTable
            Dim dtSurgeons As New DataTable
            Dim dr As DataRow
            Dim ObservationData As New StringBuilder
            Dim sb As New StringBuilder
            ' This builder is used twice. It first holds the implants table, and is then cleared
            ' and reused for the saved-images table.
            Dim ImplantsData As New StringBuilder
            ' The note code used as the key for every child lookup (surgeons, nurses, anaesthesia,
            ' wound closure, implants, orders, images).
            Dim sOTNoteCode As String = ""

            ' assistants is a shared accumulator for several comma-separated lists. It must be
            ' reset to "" before each new list, or names from the previous section would carry
            ' over into the next placeholder.
            Dim assistants As String = ""
            Dim assistantNames As String = ""

            Dim filepath As String
            Dim fileinfo As FileInfo

            Dim strReader As StreamReader


            ' The template is read from the Html folder under the application root and
            ' HTML-decoded, so that entity-encoded tags become real markup before any placeholder
            ' is replaced.
            filepath = Server.MapPath("~") & "\Html\"

            fileinfo = New FileInfo(filepath & "OperationNotes.html")
            strReader = fileinfo.OpenText
            htmlcontent = Server.HtmlDecode(strReader.ReadToEnd)
            strReader.Close()

            'Patient and Hospital Information
            objGen.HospitalInformation(htmlcontent, Request("sMhCode"))

            ' Only "OP" and "IP" are passed on to generateOPPatientInfo. Any other mode, including
            ' the default "", sends "". For example, a mode of "XY" produces the same patient
            ' block as "".
            If mode = "OP" Then
                htmlcontent = htmlcontent.Replace("[tableIPPatientInfo]", generateOPPatientInfo("OP"))
            ElseIf mode = "IP" Then
                htmlcontent = htmlcontent.Replace("[tableIPPatientInfo]", generateOPPatientInfo("IP"))
            Else
                htmlcontent = htmlcontent.Replace("[tableIPPatientInfo]", generateOPPatientInfo(""))
            End If

            ' OT_CODE is converted with CLng before the call. A value that is not numeric throws
            ' here, and the whole page falls through to the Catch block.
            dtBookedOperations = objBo.GetOperationNotes(Request("PT_NO"), CLng(Request("OT_CODE")), "", "", "", "", "")
            sOTNoteCode = Request("OT_CODE")

            ' Every single-field section below reads only the first row. When no rows come back,
            ' these replacements are skipped and the Else branch near the end shows the no-content
            ' message instead of the template.
            If dtBookedOperations.Rows.Count > 0 Then
                If sOTNoteCode = "" Then
                    ' When OT_CODE is empty, the code falls back to the first row's OTNOTE_CODE
                    ' for all later lookups.
                    sOTNoteCode = dtBookedOperations.Rows(0)("OTNOTE_CODE")
                End If

                ' The surgery date is formatted with the invariant culture as dd/MM/yyyy, so the
                ' output does not depend on the server's regional settings.
                htmlcontent = htmlcontent.Replace("[SurgDate]", CDate(dtBookedOperations.Rows(0)("ot_date")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))

                'For Doctor Details


                dtSurgeons = objBo.GetOperationNotesSurgeon(CLng(sOTNoteCode))

                If dtSurgeons.Rows.Count > 0 Then
                    For Each dr In dtSurgeons.Rows
                        ' SURGASST 2 rows go into assistants, which fills [Surgeon]. SURGASST 3
                        ' rows go into assistantNames, which fills [Assistants]. Any other code is
                        ' skipped. For example, rows coded 2, 3, 3 give one surgeon entry and two
                        ' assistant entries joined by ", ", each written as "Dr." plus the name,
                        ' two spaces and the qualification.
                        If dr("SURGASST") = 2 Then
                            If Not assistants = "" Then
                                assistants = assistants + ", "
                            End If
                            assistants = assistants & "Dr." & dr("ASST_NAME") & "  " & dr("DOC_QUAL")
                        ElseIf dr("SURGASST") = 3 Then
                            If Not assistantNames = "" Then
                                assistantNames = assistantNames + ", "
                            End If
                            assistantNames = assistantNames & "Dr." & dr("ASST_NAME") & "  " & dr("DOC_QUAL")
                        End If
                    Next
                End If

                ' When no surgeon was collected, [Surgeon] is cleared and the script hides
                ' TblSurgeon.
                If Not assistants = "" Then
                    htmlcontent = htmlcontent.Replace("[Head Surgeon]", "<span class='SubHeadStyle'>Surgeon</span>")
                    htmlcontent = htmlcontent.Replace("[Surgeon]", assistants)
                Else
                    htmlcontent = htmlcontent.Replace("[Surgeon]", "")
                    RunScript("$('#TblSurgeon').hide();", True)
                End If

                If Not assistantNames = "" Then
                    htmlcontent = htmlcontent.Replace("[Head Assistants]", "<span class='SubHeadStyle'>Assistants</span>")
                    htmlcontent = htmlcontent.Replace("[Assistants]", assistantNames)

                Else
                    htmlcontent = htmlcontent.Replace("[Head Assistants]", "")
                    htmlcontent = htmlcontent.Replace("[Assistants]", "")
                    RunScript("$('#TblAssistants').hide();", True)
                End If
                ' Reset before the scrub-nurse list reuses the same accumulator.
                assistants = ""


                'Scrub Nurse

                dtList = objBo.GetScrubNurse(CLng(sOTNoteCode))
                ' Scrub nurse names are joined with ", ". With no names, the header and value
                ' placeholders are cleared and TblScrub is hidden.
                If dtList.Rows.Count > 0 Then
                    For Each dr In dtList.Rows
                        If Not assistants = "" Then
                            assistants = assistants + ", "
                        End If
                        assistants = assistants & dr("SCRUBNURSENAME")
                    Next
                End If
                If Not assistants = "" Then
                    htmlcontent = htmlcontent.Replace("[Head Scrub]", "<span class='SubHeadStyle'>Scrub</span>")
                    htmlcontent = htmlcontent.Replace("[Scrub]", assistants)
                Else
                    htmlcontent = htmlcontent.Replace("[Head Scrub]", "")
                    htmlcontent = htmlcontent.Replace("[Scrub]", "")
                    RunScript("$('#TblScrub').hide();", True)
                End If

                'Circulating 
                assistants = ""

                ' Circulating nurses follow the same pattern as scrub nurses, using the
                ' CIRCULATINGENAME column and TblCirculating.
                dtList = objBo.GetCirculatingNurse(CLng(sOTNoteCode))
                If dtList.Rows.Count > 0 Then
                    For Each dr In dtList.Rows
                        If Not assistants = "" Then
                            assistants = assistants + ", "
                        End If
                        assistants = assistants & dr("CIRCULATINGENAME")
                    Next
                End If
                If Not assistants = "" Then
                    htmlcontent = htmlcontent.Replace("[Head Circulating]", "<span class='SubHeadStyle'>Circulating Nurse</span>")
                    htmlcontent = htmlcontent.Replace("[Circulating]", assistants)
                Else
                    htmlcontent = htmlcontent.Replace("[Head Circulating]", "")
                    htmlcontent = htmlcontent.Replace("[Circulating]", "")
                    RunScript("$('#TblCirculating').hide();", True)
                End If

                'Anesthesiologist
                assistants = ""

                ' Anaesthesiologist names come from ANEASTH_NAME. When the list is empty, the
                ' element hidden is TblAnasthasiologist, spelled exactly as it stands here.
                dtList = objBo.GetAnesthesiologists(CLng(sOTNoteCode))
                If dtList.Rows.Count > 0 Then
                    For Each dr In dtList.Rows
                        If Not assistants = "" Then
                            assistants = assistants + ", "
                        End If
                        assistants = assistants & dr("ANEASTH_NAME")
                    Next
                End If
                If Not assistants = "" Then
                    htmlcontent = htmlcontent.Replace("[Head Anesthesiologist]", "<span class='SubHeadStyle'>Anesthesiologist</span>")
                    htmlcontent = htmlcontent.Replace("[Anesthesiologist]", assistants)
                Else
                    htmlcontent = htmlcontent.Replace("[Head Anesthesiologist]", "")
                    htmlcontent = htmlcontent.Replace("[Anesthesiologist]", "")
                    RunScript("$('#TblAnasthasiologist').hide();", True)
                End If


                ' Start and end times use GetDateString with a 12-hour clock and AM/PM. Only the
                ' start time is trimmed. A DBNull value leaves the placeholder empty and does not
                ' hide anything.
                If Not IsDBNull(dtBookedOperations.Rows(0)("OTSTARTTIME")) Then
                    'Surgery Start Time
                    htmlcontent = htmlcontent.Replace("[Start Time]", objGen.GetDateString(CDate(dtBookedOperations.Rows(0)("OTSTARTTIME")), "dd/MM/yyyy hh:mm:ss tt").Trim)
                Else
                    htmlcontent = htmlcontent.Replace("[Start Time]", "")
                End If

                'Surgery End Time
                If Not IsDBNull(dtBookedOperations.Rows(0)("OTENDTIME")) Then
                    htmlcontent = htmlcontent.Replace("[End Time]", objGen.GetDateString(CDate(dtBookedOperations.Rows(0)("OTENDTIME")), "dd/MM/yyyy hh:mm:ss tt"))
                Else
                    htmlcontent = htmlcontent.Replace("[End Time]", "")
                End If

                'Tourniquet Durn
                If Val(dtBookedOperations.Rows(0)("TOURNIQUETDURN")) <> 0 Then
                    htmlcontent = htmlcontent.Replace("[Duration]", dtBookedOperations.Rows(0)("TOURNIQUETDURN") & " Minutes")
                Else
                    htmlcontent = htmlcontent.Replace("[Duration]", "")
                    RunScript("$('#tdTornduration,#tdTornduration1').hide();", True)
                End If

                ' Duration and the start/end times are exclusive. Only when the duration is 0 are
                ' the recorded start and end times shown, each hidden on its own if it is null.
                ' With a non-zero duration, both times are blanked and hidden even when they are
                ' recorded.
                If Val(dtBookedOperations.Rows(0)("TOURNIQUETDURN")) = 0 Then
                    'Tourniquet Start Time
                    If Not IsDBNull(dtBookedOperations.Rows(0)("STARTTOUNIQUET")) Then
                        htmlcontent = htmlcontent.Replace("[Start Torniquet]", objGen.GetDateString(CDate(dtBookedOperations.Rows(0)("STARTTOUNIQUET")), "dd/MM/yyyy hh:mm:ss tt"))
                    Else
                        htmlcontent = htmlcontent.Replace("[Start Torniquet]", "")
                        RunScript("$('#tdStartTorn,#tdStartTorn1').hide();", True)
                    End If

                    'Tourniquet End Time
                    If Not IsDBNull(dtBookedOperations.Rows(0)("ENDTOURNIQUET")) Then
                        htmlcontent = htmlcontent.Replace("[End Torniquet]", objGen.GetDateString(CDate(dtBookedOperations.Rows(0)("ENDTOURNIQUET")), "dd/MM/yyyy hh:mm:ss tt"))
                    Else
                        htmlcontent = htmlcontent.Replace("[End Torniquet]", "")
                        RunScript("$('#tdEndTorn,#tdEndTorn1').hide();", True)
                    End If
                Else
                    htmlcontent = htmlcontent.Replace("[Start Torniquet]", "")
                    htmlcontent = htmlcontent.Replace("[End Torniquet]", "")
                    RunScript("$('#tdEndTorn,#tdEndTorn1').hide();", True)
                    RunScript("$('#tdStartTorn,#tdStartTorn1').hide();", True)
                End If
                ' The whole tourniquet table is hidden only when the duration is 0 and both times
                ' are null.
                If Val(dtBookedOperations.Rows(0)("TOURNIQUETDURN")) = 0 And IsDBNull(dtBookedOperations.Rows(0)("STARTTOUNIQUET")) And IsDBNull(dtBookedOperations.Rows(0)("ENDTOURNIQUET")) Then
                    RunScript("$('#TblTourniquet').hide();", True)
                End If

                'Pre Operative Diagnosis
                If Not IsDBNull(dtBookedOperations.Rows(0)("PREOPER")) Then
                    htmlcontent = htmlcontent.Replace("[Head PreOperativeDiag]", "<span class='SubHeadStyle'>Pre Operative Diagnosis</span>")
                    htmlcontent = htmlcontent.Replace("[PreOperativeDiag]", Server.HtmlEncode(dtBookedOperations.Rows(0)("PREOPER")))
                Else
                    htmlcontent = htmlcontent.Replace("[Head PreOperativeDiag]", "")
                    htmlcontent = htmlcontent.Replace("[PreOperativeDiag]", "")
                    RunScript("$('#TblPreOperativeDiag').removeClass('TableData');$('#TblPreOperativeDiag').hide();", True)
                End If

                'Post Operative Diagnosis
                If Not IsDBNull(dtBookedOperations.Rows(0)("POSTOPER")) Then
                    htmlcontent = htmlcontent.Replace("[Head PostOperativeDiag]", "<span class='SubHeadStyle'>Post Operative Diagnosis</span>")
                    htmlcontent = htmlcontent.Replace("[PostOperativeDiag]", Server.HtmlEncode(dtBookedOperations.Rows(0)("POSTOPER")))
                Else
                    htmlcontent = htmlcontent.Replace("[Head PostOperativeDiag]", "")
                    htmlcontent = htmlcontent.Replace("[PostOperativeDiag]", "")
                    RunScript("$('#TblPostOperativeDiag').hide();", True)
                End If

                'Post Operative Instructions
                If Not IsDBNull(dtBookedOperations.Rows(0)("ONC_POSTOPINSTRUCTIONS")) Then
                    htmlcontent = htmlcontent.Replace("[Head PostOperativeInstruct]", "<span class='SubHeadStyle'>Post Operative Instructions</span>")
                    htmlcontent = htmlcontent.Replace("[PostOperativeInstruct]", Server.HtmlEncode(dtBookedOperations.Rows(0)("ONC_POSTOPINSTRUCTIONS")))
                Else
                    htmlcontent = htmlcontent.Replace("[Head PostOperativeInstruct]", "")
                    htmlcontent = htmlcontent.Replace("[PostOperativeInstruct]", "")
                    RunScript("$('#tblInstructions').hide();", True)
                End If

                'Type of Anasthesia
                assistants = ""
                ' The anaesthesia types (AS_DESC) are joined with ", " in the same way as the
                ' staff lists, after the accumulator was reset above.
                dtList = objBo.GetAnaesthesia(CLng(sOTNoteCode))
                If dtList.Rows.Count > 0 Then
                    For Each dr In dtList.Rows
                        If Not assistants = "" Then
                            assistants = assistants + ", "
                        End If
                        assistants = assistants & dr("AS_DESC")
                    Next
                End If
                If Not assistants = "" Then
                    htmlcontent = htmlcontent.Replace("[Head TypeAnaesthesia]", "<span class='SubHeadStyle'>Type of Anaesthesia</span>")
                    htmlcontent = htmlcontent.Replace("[TypeAnaesthesia]", assistants)
                Else
                    htmlcontent = htmlcontent.Replace("[Head TypeAnaesthesia]", "")
                    htmlcontent = htmlcontent.Replace("[TypeAnaesthesia]", "")
                    RunScript("$('#TblTypeAnaesthesia').hide();", True)
                End If

                'OT Table
                If Not IsDBNull(dtBookedOperations.Rows(0)("ot_desc")) Then
                    htmlcontent = htmlcontent.Replace("[Head OTTable]", "<span class='SubHeadStyle'>OT Table</span>")
                    htmlcontent = htmlcontent.Replace("[OTTable]", dtBookedOperations.Rows(0)("ot_desc"))
                Else
                    htmlcontent = htmlcontent.Replace("[Head OTTable]", "")
                    htmlcontent = htmlcontent.Replace("[OTTable]", "")
                    RunScript("$('#TblOTTable').hide();", True)
                End If

                'Patient Position
                If Not IsDBNull(dtBookedOperations.Rows(0)("POS_desc")) Then
                    htmlcontent = htmlcontent.Replace("[Head Position]", "<span class='SubHeadStyle'>Patient Position</span>")
                    htmlcontent = htmlcontent.Replace("[Position]", dtBookedOperations.Rows(0)("POS_desc"))
                Else
                    htmlcontent = htmlcontent.Replace("[Head Position]", "")
                    htmlcontent = htmlcontent.Replace("[Position]", "")
                    RunScript("$('#TblPosition').hide();", True)
                End If

                'IntraOperative Investigation
                If Not IsDBNull(dtBookedOperations.Rows(0)("Intra_desc")) Then
                    htmlcontent = htmlcontent.Replace("[Head IntraOperative]", "<span class='SubHeadStyle'>Intra Operative Investigation</span>")
                    htmlcontent = htmlcontent.Replace("[IntraOperative]", Server.HtmlEncode(dtBookedOperations.Rows(0)("Intra_desc")))
                Else
                    htmlcontent = htmlcontent.Replace("[Head IntraOperative]", "")
                    htmlcontent = htmlcontent.Replace("[IntraOperative]", "")
                    RunScript("$('#TblIntraOperative').hide();", True)
                End If

                'Approach/Incision
                If Not IsDBNull(dtBookedOperations.Rows(0)("APPROACHINCISION")) Then
                    htmlcontent = htmlcontent.Replace("[Head Approach/Incision]", "<span class='SubHeadStyle'>Approach/Incision</span>")
                    htmlcontent = htmlcontent.Replace("[Approach/Incision]", Server.HtmlEncode(dtBookedOperations.Rows(0)("APPROACHINCISION")))
                Else
                    htmlcontent = htmlcontent.Replace("[Head Approach/Incision]", "")
                    htmlcontent = htmlcontent.Replace("[Approach/Incision]", "")
                    RunScript("$('#TblApproach').hide();", True)
                End If

                'No of Units Tranasfused
                If Not IsDBNull(dtBookedOperations.Rows(0)("BLOODTRUNITS")) AndAlso Not Val(dtBookedOperations.Rows(0)("BLOODTRUNITS")) = 0 Then
                    htmlcontent = htmlcontent.Replace("[NoofUnitsTransfused]", dtBookedOperations.Rows(0)("BLOODTRUNITS"))
                Else
                    htmlcontent = htmlcontent.Replace("[NoofUnitsTransfused]", "")

                End If

                'Blood Group
                If Not IsDBNull(dtBookedOperations.Rows(0)("BG_ALIAS")) Then
                    htmlcontent = htmlcontent.Replace("[Bloodgroup]", dtBookedOperations.Rows(0)("BG_ALIAS"))
                Else
                    htmlcontent = htmlcontent.Replace("[Bloodgroup]", "")
                End If

                'Estimated Blood Loss
                If Not IsDBNull(dtBookedOperations.Rows(0)("ESTBLOODLOSS")) AndAlso Not Val(dtBookedOperations.Rows(0)("ESTBLOODLOSS")) = 0 Then
                    htmlcontent = htmlcontent.Replace("[Estimated Blood Loss]", dtBookedOperations.Rows(0)("ESTBLOODLOSS"))
                Else
                    htmlcontent = htmlcontent.Replace("[Estimated Blood Loss]", "")

                End If

                ' Calling ToString before Val turns DBNull into "", and Val("") is 0, so a null
                ' count or a null loss counts as zero here. The blood table is hidden only when
                ' the units are zero, the group is null and the loss is zero.
                If Val(dtBookedOperations.Rows(0)("BLOODTRUNITS").ToString) = 0 And IsDBNull(dtBookedOperations.Rows(0)("BG_ALIAS")) And Val(dtBookedOperations.Rows(0)("ESTBLOODLOSS").ToString) = 0 Then
                    RunScript("$('#TblEstimated').hide();", True)
                End If

                'Specimen------

                'Biopsy
                If Not IsDBNull(dtBookedOperations.Rows(0)("SENTOBIOPSYYESNO")) Then
                    ' The biopsy, frozen section and culture flags show "Yes" only for exactly
                    ' "Y". Any other non-null value shows "No", and null leaves the field blank.
                    htmlcontent = htmlcontent.Replace("[Biopsy]", IIf(dtBookedOperations.Rows(0)("SENTOBIOPSYYESNO") = "Y", "Yes", "No"))
                Else
                    htmlcontent = htmlcontent.Replace("[Biopsy]", "")
                End If

                'Frozen
                If Not IsDBNull(dtBookedOperations.Rows(0)("FROZENSECTIONYESNO")) Then
                    htmlcontent = htmlcontent.Replace("[Frozen]", IIf(dtBookedOperations.Rows(0)("FROZENSECTIONYESNO") = "Y", "Yes", "No"))
                Else
                    htmlcontent = htmlcontent.Replace("[Frozen]", "")
                End If

                'Culture
                If Not IsDBNull(dtBookedOperations.Rows(0)("CULTUREYESNO")) Then
                    htmlcontent = htmlcontent.Replace("[Culture]", IIf(dtBookedOperations.Rows(0)("CULTUREYESNO") = "Y", "Yes", "No"))
                Else
                    htmlcontent = htmlcontent.Replace("[Culture]", "")
                End If

                ' The specimen table is hidden only when Speci_desc is null and all three flags
                ' are exactly "N". A null flag gives "" from ToString, which is not "N", so in
                ' that case the table stays visible.
                If IsDBNull(dtBookedOperations.Rows(0)("Speci_desc")) And _
                    dtBookedOperations.Rows(0)("SENTOBIOPSYYESNO").ToString = "N" And _
                     dtBookedOperations.Rows(0)("FROZENSECTIONYESNO").ToString = "N" And _
                    dtBookedOperations.Rows(0)("CULTUREYESNO").ToString = "N" Then
                    RunScript("$('#TblSpecimen').hide();", True)
                End If

                'Operative Procedure
                If Not IsDBNull(dtBookedOperations.Rows(0)("OPRPROCEDURE")) Then
                    htmlcontent = htmlcontent.Replace("[Head OperativeProcedure]", "<span class='SubHeadStyle'>Operative Procedure</span>")
                    htmlcontent = htmlcontent.Replace("[OperativeProcedure]", Server.HtmlEncode(dtBookedOperations.Rows(0)("OPRPROCEDURE")))
                Else
                    htmlcontent = htmlcontent.Replace("[Head OperativeProcedure]", "")
                    htmlcontent = htmlcontent.Replace("[OperativeProcedure]", "")
                    RunScript("$('#TblOperativeProcedure').hide();", True)
                End If

                'Course During Surgery
                If Not IsDBNull(dtBookedOperations.Rows(0)("COURSESURG")) Then
                    htmlcontent = htmlcontent.Replace("[Head Course During Surgery]", "<span class='SubHeadStyle'>Course During Surgery</span>")
                    htmlcontent = htmlcontent.Replace("[Course During Surgery]", Server.HtmlEncode(dtBookedOperations.Rows(0)("COURSESURG")))
                Else
                    htmlcontent = htmlcontent.Replace("[Head Course During Surgery]", "")
                    htmlcontent = htmlcontent.Replace("[Course During Surgery]", "")
                    RunScript("$('#TblCourse').hide();", True)
                End If

                'Operative Findings
                If Not IsDBNull(dtBookedOperations.Rows(0)("OPER_FINDINGS")) Or Not IsDBNull(dtBookedOperations.Rows(0)("Speci_desc")) Then
                    htmlcontent = htmlcontent.Replace("[Head Operative Findings]", "<span class='SubHeadStyle'>Operative Findings</span>")
                    If Not IsDBNull(dtBookedOperations.Rows(0)("OPER_FINDINGS")) Then
                        htmlcontent = htmlcontent.Replace("[Operative Findings]", Server.HtmlEncode(dtBookedOperations.Rows(0)("OPER_FINDINGS")))
                    Else
                        htmlcontent = htmlcontent.Replace("[Operative Findings]", "")
                    End If
                    If Not IsDBNull(dtBookedOperations.Rows(0)("Speci_desc")) Then
                        htmlcontent = htmlcontent.Replace("[Head Specimens]", "<strong>Specimens:</strong> ")
                        htmlcontent = htmlcontent.Replace("[Specimen]", Server.HtmlEncode(dtBookedOperations.Rows(0)("Speci_desc")))
                    Else
                        htmlcontent = htmlcontent.Replace("[Head Specimens]", "")
                        htmlcontent = htmlcontent.Replace("[Specimen]", "")
                    End If
                Else
                    htmlcontent = htmlcontent.Replace("[Head Operative Findings]", "")
                    htmlcontent = htmlcontent.Replace("[Operative Findings]", "")
                    htmlcontent = htmlcontent.Replace("[Head Specimens]", "")
                    htmlcontent = htmlcontent.Replace("[Specimen]", "")
                    RunScript("$('#TblOperativeFindings').hide();", True)
                End If

                'Gutters
                If Not IsDBNull(dtBookedOperations.Rows(0)("GUTTERSDN")) Then
                    htmlcontent = htmlcontent.Replace("[Head Gutters]", "<span class='SubHeadStyle'>Gutters</span>")
                    htmlcontent = htmlcontent.Replace("[Gutters]", Server.HtmlEncode(dtBookedOperations.Rows(0)("GUTTERSDN")))
                Else
                    htmlcontent = htmlcontent.Replace("[Head Gutters]", "")
                    htmlcontent = htmlcontent.Replace("[Gutters]", "")
                    RunScript("$('#TblGutters').hide();", True)
                End If

                'ACl/PCL
                If Not IsDBNull(dtBookedOperations.Rows(0)("ACLDN")) Then
                    htmlcontent = htmlcontent.Replace("[Head ACL/PCL]", "<span class='SubHeadStyle'>ACL/PCL</span>")
                    htmlcontent = htmlcontent.Replace("[ACL/PCL]", Server.HtmlEncode(dtBookedOperations.Rows(0)("ACLDN")))
                Else
                    htmlcontent = htmlcontent.Replace("[Head ACL/PCL]", "")
                    htmlcontent = htmlcontent.Replace("[ACL/PCL]", "")
                    RunScript("$('#TblACL').hide();", True)
                End If

                'LateralMeniscus
                If Not IsDBNull(dtBookedOperations.Rows(0)("LATERALMENIDN")) Then
                    htmlcontent = htmlcontent.Replace("[Head LateralMeniscus]", "<span class='SubHeadStyle'>Lateral Meniscus</span>")
                    htmlcontent = htmlcontent.Replace("[LateralMeniscus]", Server.HtmlEncode(dtBookedOperations.Rows(0)("LATERALMENIDN")))
                Else
                    htmlcontent = htmlcontent.Replace("[Head LateralMeniscus]", "")
                    htmlcontent = htmlcontent.Replace("[LateralMeniscus]", "")
                    RunScript("$('#TblLateralMeniscus').hide();", True)
                End If

                'Loose Bodies
                If Not IsDBNull(dtBookedOperations.Rows(0)("LOOSEDN")) Then
                    htmlcontent = htmlcontent.Replace("[Loose Bodies]", Server.HtmlEncode(dtBookedOperations.Rows(0)("LOOSEDN")))
                Else
                    htmlcontent = htmlcontent.Replace("[Loose Bodies]", "")
                    RunScript("$('#TblLooseBodies').hide();", True)
                End If

                'Procedure Description
                If Not IsDBNull(dtBookedOperations.Rows(0)("desc_proc")) Then
                    htmlcontent = htmlcontent.Replace("[Head Procedure Description]", "<span class='SubHeadStyle'>Procedure Description</span>")
                    ' The text is encoded first, and then every line-break form becomes <br />.
                    ' CRLF is replaced before the lone CR and LF, so a Windows line break becomes
                    ' one <br /> instead of two.
                    htmlcontent = htmlcontent.Replace("[Procedure Description]", Server.HtmlEncode(dtBookedOperations.Rows(0)("desc_proc").ToString).Replace(vbCrLf, "<br />").Replace(vbCr, "<br />").Replace(vbLf, "<br />"))
                Else
                    htmlcontent = htmlcontent.Replace("[Head Procedure Description]", "")
                    htmlcontent = htmlcontent.Replace("[Procedure Description]", "")
                    RunScript("$('#TblProcedureDescription').hide();", True)
                End If

                If Not IsDBNull(dtBookedOperations.Rows(0)("FATPADDN")) Then
                    ' "Y" maps to Done, "N" maps to Not Done, and any other non-null value maps to
                    ' "". IIf evaluates both branches, so both comparisons always run.
                    htmlcontent = htmlcontent.Replace("[FatPad]", IIf(dtBookedOperations.Rows(0)("FATPADDN") = "Y", "Done", (IIf(dtBookedOperations.Rows(0)("FATPADDN") = "N", "Not Done", ""))))
                Else
                    htmlcontent = htmlcontent.Replace("[FatPad]", "")
                End If

                If Not IsDBNull(dtBookedOperations.Rows(0)("KLEBISHDN")) Then
                    htmlcontent = htmlcontent.Replace("[Klebish]", IIf(dtBookedOperations.Rows(0)("KLEBISHDN") = "Y", "Done", (IIf(dtBookedOperations.Rows(0)("KLEBISHDN") = "N", "Not Done", ""))))
                Else
                    htmlcontent = htmlcontent.Replace("[Klebish]", "")
                End If

                If Not IsDBNull(dtBookedOperations.Rows(0)("PATELLARDN")) Then
                    htmlcontent = htmlcontent.Replace("[Patellar]", IIf(dtBookedOperations.Rows(0)("PATELLARDN") = "Y", "Done", (IIf(dtBookedOperations.Rows(0)("PATELLARDN") = "N", "Not Done", ""))))
                Else
                    htmlcontent = htmlcontent.Replace("[Patellar]", "")
                End If

                If Not IsDBNull(dtBookedOperations.Rows(0)("LATERALRELDN")) Then
                    htmlcontent = htmlcontent.Replace("[LateralRelease]", IIf(dtBookedOperations.Rows(0)("LATERALRELDN") = "Y", "Done", (IIf(dtBookedOperations.Rows(0)("LATERALRELDN") = "N", "Not Done", ""))))
                Else
                    htmlcontent = htmlcontent.Replace("[LateralRelease]", "")
                End If

                ' The fat pad, Klebish, patellar and lateral release group is hidden only when all
                ' four flags are null.
                If IsDBNull(dtBookedOperations.Rows(0)("FATPADDN")) And IsDBNull(dtBookedOperations.Rows(0)("KLEBISHDN")) And IsDBNull(dtBookedOperations.Rows(0)("PATELLARDN")) And IsDBNull(dtBookedOperations.Rows(0)("LATERALRELDN")) Then
                    RunScript("$('#TblFatPadHead').hide();", True)
                End If

                'Dressings
                If Not IsDBNull(dtBookedOperations.Rows(0)("DRES_DESC")) Then
                    htmlcontent = htmlcontent.Replace("[Head Dressings]", "<span class='SubHeadStyle'>Dressings</span>")
                    htmlcontent = htmlcontent.Replace("[Dressings]", dtBookedOperations.Rows(0)("DRES_DESC"))
                Else
                    htmlcontent = htmlcontent.Replace("[Head Dressings]", "")
                    htmlcontent = htmlcontent.Replace("[Dressings]", "")
                    RunScript("$('#TblDressings').hide();", True)
                End If

                'Drain Type
                If Not IsDBNull(dtBookedOperations.Rows(0)("draintype_desc")) Then

                    htmlcontent = htmlcontent.Replace("[Drain Type]", dtBookedOperations.Rows(0)("draintype_desc"))
                Else
                    htmlcontent = htmlcontent.Replace("[Drain Type]", "")

                End If
                'No of drains
                If Not IsDBNull(dtBookedOperations.Rows(0)("drain_no")) Then

                    htmlcontent = htmlcontent.Replace("[No of Drains]", dtBookedOperations.Rows(0)("drain_no"))
                Else
                    htmlcontent = htmlcontent.Replace("[No of Drains]", "")

                End If

                'SuturedtoSkin
                If Not IsDBNull(dtBookedOperations.Rows(0)("SUTUREDTOSKINYESNO")) Then
                    htmlcontent = htmlcontent.Replace("[SuturedtoSkin]", IIf(dtBookedOperations.Rows(0)("SUTUREDTOSKINYESNO") = "Y", "Yes", "No"))
                Else
                    htmlcontent = htmlcontent.Replace("[SuturedtoSkin]", "")
                End If

                ' Calling ToString before Val treats a null drain number as 0. The drain table is
                ' hidden only when the type is null, the count is zero and the sutured flag is
                ' exactly "N".
                If IsDBNull(dtBookedOperations.Rows(0)("draintype_desc")) And Val(dtBookedOperations.Rows(0)("drain_no").ToString) = 0 And dtBookedOperations.Rows(0)("SUTUREDTOSKINYESNO").ToString = "N" Then
                    RunScript("$('#TblDrainType').hide();", True)
                End If

                'Wound CLosure
                dtList = objBo.GetWoundClosure(CLng(sOTNoteCode))

                ' Each wound closure row is numbered from 1 in the Sl# column. A null description
                ' or suture material writes an empty cell, and no lookup rows at all hides
                ' TblWoundDescr.
                If dtList.Rows.Count > 0 Then
                    sb.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td class='TableHead'>Sl#</td>")


                    sb.AppendLine("<td class='TableHead'>Description</td>")
                    sb.AppendLine("<td class='TableHead'>Suture Material</td>")
                    sb.AppendLine("</tr>")

                    Dim i As Integer = 0

                    For Each dr In dtList.Rows
                        i = i + 1
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td class='TableData'>" & i & "</td>")

                        sb.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("Wo_DESC")), "", dr("Wo_DESC")) & "</td>")
                        sb.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("SM_DESC")), "", dr("SM_DESC")) & "</td>")
                        sb.AppendLine("</tr>")
                    Next
                    sb.AppendLine("</table>")

                    If Not sb.ToString = "" Then
                        htmlcontent = htmlcontent.Replace("[Head WoundDescr]", "<span class='SubHeadStyle'>Wound Closure</span>")
                        htmlcontent = htmlcontent.Replace("[WoundDescr]", sb.ToString)
                    Else
                        htmlcontent = htmlcontent.Replace("[Head WoundDescr]", "")
                        htmlcontent = htmlcontent.Replace("[WoundDescr]", "")
                        RunScript("$('#TblWoundDescr').hide();", True)
                    End If
                Else
                    htmlcontent = htmlcontent.Replace("[Head WoundDescr]", "")
                    htmlcontent = htmlcontent.Replace("[WoundDescr]", "")
                    RunScript("$('#TblWoundDescr').hide();", True)
                End If

                ' The implants table is built like the wound closure table, with a numbered Sl#
                ' column, the description, the size and the total count.
                dtList = objBo.GetImplantUsed(CLng(sOTNoteCode))

                If dtList.Rows.Count > 0 Then

                    ImplantsData.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                    ImplantsData.AppendLine("<tr>")
                    ImplantsData.AppendLine("<td class='TableHead'>Sl#</td>")


                    ImplantsData.AppendLine("<td class='TableHead'>Implants</td>")
                    ImplantsData.AppendLine("<td class='TableHead'>Size</td>")
                    ImplantsData.AppendLine("<td class='TableHead'>Total No</td>")
                    ImplantsData.AppendLine("</tr>")

                    Dim i As Integer = 0
                    For Each dr In dtList.Rows
                        i = i + 1
                        ImplantsData.AppendLine("<tr>")
                        ImplantsData.AppendLine("<td class='TableData'>" & i & "</td>")
                        ImplantsData.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("IMPLANT_DESC")), "", dr("IMPLANT_DESC")) & "</td>")
                        ImplantsData.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("SIZES")), "", dr("SIZES")) & "</td>")
                        ImplantsData.AppendLine("<td class='TableData'>" & IIf(IsDBNull(dr("TOTALNO")), "", dr("TOTALNO")) & "</td>")
                        ImplantsData.AppendLine("</tr>")
                    Next
                    ImplantsData.AppendLine("</table>")

                    If Not ImplantsData.ToString = "" Then
                        htmlcontent = htmlcontent.Replace("[Head Implants]", "<span class='SubHeadStyle'>Implants Used</span>")
                        htmlcontent = htmlcontent.Replace("[Implants]", ImplantsData.ToString)
                    Else
                        htmlcontent = htmlcontent.Replace("[Head Implants]", "")
                        htmlcontent = htmlcontent.Replace("[Implants]", "")
                        RunScript("$('#TblImplants').hide();", True)
                    End If
                Else
                    htmlcontent = htmlcontent.Replace("[Head Implants]", "")
                    htmlcontent = htmlcontent.Replace("[Implants]", "")
                    RunScript("$('#TblImplants').hide();", True)
                End If

                'Sponge and Instrument
                If Not IsDBNull(dtBookedOperations.Rows(0)("SPONGECHECKYESNO")) Then

                    ' The sponge and instrument check shows "Yes" only for exactly "Y". When the
                    ' value is null, TblSponge is hidden.
                    htmlcontent = htmlcontent.Replace("[Sponge&Instrument]", IIf(dtBookedOperations.Rows(0)("SPONGECHECKYESNO") = "Y", "Yes", "No"))
                Else
                    htmlcontent = htmlcontent.Replace("[Sponge&Instrument]", "")
                    RunScript("$('#TblSponge').hide();", True)
                End If
                'ONN_SpongeCount  ONC_SpongeWhome
                If Not IsDBNull(dtBookedOperations.Rows(0)("ONN_SpongeCount")) Then

                    ' The sponge count is shown only when it is greater than 0. A zero or null
                    ' count clears the placeholder and hides spngCount.
                    If dtBookedOperations.Rows(0)("ONN_SpongeCount") > 0 Then
                        htmlcontent = htmlcontent.Replace("[Sponge Count]", dtBookedOperations.Rows(0)("ONN_SpongeCount"))
                    Else
                        htmlcontent = htmlcontent.Replace("[Sponge Count]", "")
                        RunScript("$('#spngCount').hide();", True)
                    End If
                Else
                    htmlcontent = htmlcontent.Replace("[Sponge Count]", "")
                    RunScript("$('#spngCount').hide();", True)
                End If

                If Not IsDBNull(dtBookedOperations.Rows(0)("ONC_SpongeWhome")) Then
                    htmlcontent = htmlcontent.Replace("[Whom]", dtBookedOperations.Rows(0)("ONC_SpongeWhome"))
                Else
                    htmlcontent = htmlcontent.Replace("[Whom]", "")
                    RunScript("$('#spngWhomR').hide();", True)
                End If

                'Post Operative Recovery
                If Not IsDBNull(dtBookedOperations.Rows(0)("Recover_desc")) Then
                    htmlcontent = htmlcontent.Replace("[Head PostOperativeRecover]", "<span class='SubHeadStyle'>Post Operative Recovery</span>")
                    htmlcontent = htmlcontent.Replace("[PostOperativeRecover]", dtBookedOperations.Rows(0)("Recover_desc"))
                Else
                    htmlcontent = htmlcontent.Replace("[Head PostOperativeRecover]", "")
                    htmlcontent = htmlcontent.Replace("[PostOperativeRecover]", "")
                    RunScript("$('#TblPostOperativeRecover').hide();", True)
                End If


                'Tranasfered To
                If Not IsDBNull(dtBookedOperations.Rows(0)("ADMBED")) Then
                    ' String.Replace substitutes every occurrence, so once "Admitted Bed" has been
                    ' written no [TransferedTo] placeholder is left. The rtc_desc replacement that
                    ' follows then changes nothing. For example, with ADMBED "Y" and a recorded
                    ' rtc_desc, the page shows "Admitted Bed".
                    If dtBookedOperations.Rows(0)("ADMBED") = "Y" Then
                        htmlcontent = htmlcontent.Replace("[TransferedTo]", "Admitted Bed")
                    End If


                    If Not IsDBNull(dtBookedOperations.Rows(0)("rtc_desc")) Then
                        htmlcontent = htmlcontent.Replace("[TransferedTo]", dtBookedOperations.Rows(0)("rtc_desc"))
                    Else
                        htmlcontent = htmlcontent.Replace("[TransferedTo]", "")
                    End If
                Else
                    If Not IsDBNull(dtBookedOperations.Rows(0)("rtc_desc")) Then
                        htmlcontent = htmlcontent.Replace("[TransferedTo]", dtBookedOperations.Rows(0)("rtc_desc"))
                    Else
                        htmlcontent = htmlcontent.Replace("[TransferedTo]", "")
                        RunScript("$('#TblTransferedTo').hide();", True)
                    End If
                End If


                ' OrElse stops at a null ADMBED, so the "N" comparison never runs on DBNull. The
                ' table is hidden when the bed flag is absent or "N" and no rtc_desc is recorded.
                If (IsDBNull(dtBookedOperations.Rows(0)("ADMBED")) OrElse dtBookedOperations.Rows(0)("ADMBED") = "N") And _
                     IsDBNull(dtBookedOperations.Rows(0)("rtc_desc")) Then
                    RunScript("$('#TblTransferedTo').hide();", True)
                End If


                'Remarks
                If Not IsDBNull(dtBookedOperations.Rows(0)("Remarks")) Then
                    htmlcontent = htmlcontent.Replace("[Head Remarks]", "<span class='SubHeadStyle'>Remarks</span>")
                    htmlcontent = htmlcontent.Replace("[Remarks]", Server.HtmlEncode(dtBookedOperations.Rows(0)("Remarks")))
                Else
                    htmlcontent = htmlcontent.Replace("[Head Remarks]", "")
                    htmlcontent = htmlcontent.Replace("[Remarks]", "")
                    RunScript("$('#TblRemarks').hide();", True)
                End If

            End If

            'Post Opertaive Order
            dtList = objBo.GetPostOpOrders(CLng(sOTNoteCode))

            If dtList.Rows.Count > 0 Then
                ObservationData.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                ObservationData.AppendLine("<tr>")
                ObservationData.AppendLine("<td class='TableHead'>Sl#</td>")

                ObservationData.AppendLine("<td class='TableHead'>Medicine</td>")
                ObservationData.AppendLine("<td class='TableHead clsOperStrength'>Strength</td>")
                ObservationData.AppendLine("<td class='TableHead clsOperDosage'>Dosage</td>")
                ObservationData.AppendLine("<td class='TableHead clsOperUOM'>UOM</td>")
                ObservationData.AppendLine("<td class='TableHead clsOperFrequency'>Frequency</td>")
                ObservationData.AppendLine("<td class='TableHead clsOperRoute'>Route</td>")
                ObservationData.AppendLine("<td class='TableHead clsOperRemarks'>Remarks</td>")
                ObservationData.AppendLine("<td class='TableHead clsOperPeriod'>Period</td>")
                ObservationData.AppendLine("<td class='TableHead clsOperQty' style='text-align:right;'>Qty</td>")
                ObservationData.AppendLine("</tr>")

                Dim i As Integer = 0

                For Each dr In dtList.Rows
                    i = i + 1
                    ObservationData.AppendLine("<tr>")
                    ObservationData.AppendLine("<td class='TableData'>" & i & "</td>")

                    ' The medicine and brand names are converted with CStr and shown in proper
                    ' case. Both columns must be non-null, because CStr of DBNull throws and sends
                    ' the whole page to the Catch block.
                    ObservationData.AppendLine("<td class='TableData'>" & StrConv(CStr(dr("VSC_MEDICINE")), VbStrConv.ProperCase) & " (" & StrConv(CStr(dr("Brand_Name")), VbStrConv.ProperCase) & ")</td>")

                    ObservationData.AppendLine("<td class='TableData clsOperStrength'>" & IIf(IsDBNull(dr("OTC_STRENGTH")), "", dr("OTC_STRENGTH")) & "</td>")
                    ' The dosage goes through Val, so text such as "2.50" is shown as a number
                    ' with the trailing zero dropped.
                    ObservationData.AppendLine("<td class='TableData clsOperDosage'>" & IIf(IsDBNull(dr("VSN_QTY")), "", Val(dr("VSN_QTY"))) & "</td>")
                    ObservationData.AppendLine("<td class='TableData clsOperUOM'>" & IIf(IsDBNull(dr("UNC_ALIAS")), "", dr("UNC_ALIAS")) & "</td>")
                    ObservationData.AppendLine("<td class='TableData clsOperFrequency'> " & StrConv(CStr(IIf(IsDBNull(dr("DSC_DESC")), "", dr("DSC_DESC"))), VbStrConv.ProperCase) & "</td>")

                    ObservationData.AppendLine("<td class='TableData clsOperRoute'>" & IIf(IsDBNull(dr("MR_DESC")), "", dr("MR_DESC")) & "</td>")
                    ObservationData.AppendLine("<td class='TableData clsOperRemarks'>" & Server.HtmlEncode(IIf(IsDBNull(dr("Remarks")), "", dr("Remarks"))) & "</td>")
                    ' The period is the number of days, a space, and the period type description.
                    ObservationData.AppendLine("<td class='TableData clsOperPeriod'>" & IIf(IsDBNull(dr("VSN_DAYS")), "", dr("VSN_DAYS")) & " " & dr("PeriodTypeDesc") & "</td>")
                    ObservationData.AppendLine("<td class='TableData clsOperQty' style='text-align:right;'>" & IIf(IsDBNull(dr("VSN_NUMBER")), "", dr("VSN_NUMBER")) & "</td>")
                    ObservationData.AppendLine("</tr>")
                Next
                ObservationData.AppendLine("</table>")

            End If

            Dim dt As New DataTable
            ' Cleared so that the image table does not get appended after the implants table
            ' already built in this builder.
            ImplantsData.Clear()
            ' Val is applied before CLng, so a code that is not numeric becomes 0 here instead of
            ' throwing.
            dt = objBo.GetSavedImages(CLng(Val(sOTNoteCode)), 0)
            ' Images are listed only when rows exist and IsSinglePathSegment accepts the request's
            ' Pt_no, because that value becomes one folder of the image path.
            If dt.Rows.Count > 0 AndAlso IsSinglePathSegment(Request("Pt_no")) Then

                Dim objSettingsBo As New SettingsBLL
                Dim oHospitalSettingsDto As New HospitalSettingsDto

                oHospitalSettingsDto = objSettingsBo.GetHospitalSettings()

                Dim img As String = ""

                ImplantsData.AppendLine("<table class='TableData FS11 ' style='width:100%;'>")
                Dim i As Integer = 0
                For Each dr In dt.Rows
                    i = i + 1
                    ImplantsData.AppendLine("<tr>")
                    ' The image path is WebImagePath/Pt_no/Phy_DESC/FILENAME. The result of
                    ' GetImageDataAsBase64 for that path is placed directly in the src attribute.
                    img = oHospitalSettingsDto.WebImagePath & "/" & Request("Pt_no") & "/" & dr("Phy_DESC") & "/" & dr("FILENAME")
                    ImplantsData.AppendLine("<td class='TableData'><img src='" & GetImageDataAsBase64(img) & "' /></td>")
                    ImplantsData.AppendLine("</tr>")
                Next
                ImplantsData.AppendLine("</table>")

                If Not ImplantsData.ToString = "" Then
                    htmlcontent = htmlcontent.Replace("[OperImages]", ImplantsData.ToString)
                Else
                    htmlcontent = htmlcontent.Replace("[OperImages]", "")
                End If
            Else
                htmlcontent = htmlcontent.Replace("[OperImages]", "")
            End If

            ' Checked again because the post-operative orders and images above run even when no
            ' operation row exists.
            If dtBookedOperations.Rows.Count > 0 Then

                'Other Advice
                If Not IsDBNull(dtBookedOperations.Rows(0)("otheradv")) Then
                    ObservationData.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                    ObservationData.AppendLine("<tr>")
                    ObservationData.AppendLine("<td class='TableData'><pre> " & Server.HtmlEncode(StrConv(CStr(dtBookedOperations.Rows(0)("otheradv")), VbStrConv.ProperCase)) & "</pre></td>")

                    ObservationData.AppendLine("</tr>")
                    ObservationData.AppendLine("</table>")
                End If


                ' The orders heading and table are hidden only when there are neither orders nor
                ' other advice.
                If Not ObservationData.ToString = "" Then
                    htmlcontent = htmlcontent.Replace("[Head PostOperativeOrders]", "<span class='SubHeadStyle'>Post Operative Orders</span>")
                    htmlcontent = htmlcontent.Replace("[PostOperativeOrders]", ObservationData.ToString)
                Else
                    htmlcontent = htmlcontent.Replace("[Head PostOperativeOrders]", "")
                    htmlcontent = htmlcontent.Replace("[PostOperativeOrders]", "")
                    RunScript("$('#TblPostOperativeOrdersHead').hide();", True)
                    RunScript("$('#TblPostOperativeOrders').hide();", True)
                End If

                ' The preparer's name and qualification come from the first surgeon row. With no
                ' surgeon rows, the line is blank.
                If dtSurgeons.Rows.Count > 0 Then
                    If Not IsDBNull(dtSurgeons.Rows(0)("PrepDocname")) Then
                        htmlcontent = htmlcontent.Replace("[PreparedBy]", "Prepared By : " & dtSurgeons.Rows(0)("PrepDocname") & " " & dtSurgeons.Rows(0)("PrepDocQual"))
                    Else
                        htmlcontent = htmlcontent.Replace("[PreparedBy]", "")
                    End If
                Else
                    htmlcontent = htmlcontent.Replace("[PreparedBy]", "")

                End If
                ' The signature is loaded by the browser from AjaxRequest.aspx, using the do_code
                ' of the first operation row.
                htmlcontent = htmlcontent.Replace("[Sign]", "<div style='margin-left: 28px;margin-bottom: 20px;'><img SRC='../AjaxRequest.aspx?ReqType=EMR-GetDocSignature&docode=" & dtBookedOperations.Rows(0)("do_code") & "'></div>")
                PatientRecordDiv.InnerHtml = htmlcontent
            Else
                ' With no operation row, the toolbar is hidden and a fixed message replaces the
                ' template.
                DivPageToolBar.Style.Add("display", "none")
                PatientRecordDiv.InnerHtml = "<div class='cssNoContent'>There is no operation details available.</div>"
            End If

        Catch ex As Exception
            ' The exception is logged in the same format as the other page methods and is not
            ' rethrown, so PatientRecordDiv keeps its previous content.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region



End Class
