Imports System.Web
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class PR_CallFroms
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the operation-date picker as an unordered list from the rows GetOperationDate returns
    ''' for the request's pt_no and Docode, and writes the whole markup into OperationDateSelDiv in
    ''' one assignment. Each list item carries data-pt_no, data-ot_date, data-ot_code and
    ''' data-MHcode attributes from its row, and the visible text is the formatted date, the
    ''' doctor's name and the MHC_DESC value in brackets. Rows appear in the order the table holds
    ''' them.
    ''' </summary>
    Private Sub LoadOperationDates()
        Dim objOperationNotesBLL As New OperationNotesBLL()
        Dim dtOperationDate As New DataTable()
        Dim strData As String = ""
        Dim strAttributes As String = ""
        ' Counts the items already written, so the check below can tell the first row from the
        ' rest.
        Dim cnt As Integer = 0
        Dim objGenFunction As New GenFunction()
        Try

            ' The two trailing empty strings are passed as they stand, and whatever rows come back
            ' drive the list. When no rows come back, the result is an empty "<ul ...></ul>"
            ' rather than a message.
            dtOperationDate = objOperationNotesBLL.GetOperationDate(Request("pt_no"), Request("Docode"), "", "")
            strData = strData & "<ul style='padding-left: 0px; margin-top: 0px;'>"
            For Each row In dtOperationDate.Rows

                ' HtmlAttributeEncode escapes quotes, so a quote inside a value cannot end the
                ' double-quoted attribute early. Convert.ToString turns DBNull into an empty
                ' string. The ot_date line uses CStr instead, and CStr throws on DBNull, so a row
                ' with no date sends control to the Catch block with the div left unchanged.
                strAttributes = " data-pt_no=""" & HttpUtility.HtmlAttributeEncode(Convert.ToString(row("pt_no"))) & """"
                strAttributes = strAttributes & " data-ot_date=""" & HttpUtility.HtmlAttributeEncode(CStr(row("ot_date"))) & """"
                strAttributes = strAttributes & " data-ot_code=""" & HttpUtility.HtmlAttributeEncode(Convert.ToString(row("OTNOTE_CODE"))) & """"
                strAttributes = strAttributes & " data-MHcode=""" & HttpUtility.HtmlAttributeEncode(Convert.ToString(row("ONC_MHCODE"))) & """"

                ' Only the first row gets the MenuActive class. With three dates, the first li is
                ' marked and the other two are plain.
                If cnt = 0 Then
                    strData = strData & " <li class='MenuActive' " & strAttributes & ">"
                Else
                    strData = strData & " <li " & strAttributes & ">"
                End If
                ' The visible date always goes through GetDateString with dd/MM/yyyy. The
                ' data-ot_date attribute keeps the CStr form of the same value, so the two texts
                ' can differ.
                strData = strData & "<span class='DClass'>" & objGenFunction.GetDateString(row("ot_date"), "dd/MM/yyyy") & "</span> "

                strData = strData & "<span class='DDClass'>Dr. " & HttpUtility.HtmlEncode(Convert.ToString(row("Doc_Name"))) & "</span>"
                strData = strData & "<span class='DDClass'>  (" & HttpUtility.HtmlEncode(Convert.ToString(row("MHC_DESC"))) & ")</span>"
                strData = strData & "</li>"
                cnt = cnt + 1

            Next
            strData = strData & "</ul>"
            ' The list is assigned only after every row is built, so a failure partway through
            ' never shows a half-built list.
            OperationDateSelDiv.InnerHtml = strData

        Catch ex As Exception
            ' The exception is logged with the method name, its message and the raw request URL,
            ' and it is not rethrown. The page still renders, and the div keeps whatever it held
            ' before.
            objGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#Region "Patient Records"

    ''' <summary>
    ''' Fills the AssessmentCommon.htm template for the ER assessment view and assigns it to
    ''' PatientRecordDiv. It first replaces the title, hospital and patient placeholders. It then
    ''' builds one HTML fragment from the first physician-assessment row and from the ER medicines
    ''' list, and that fragment replaces [DetailsLink]. Because the div is assigned only at the very
    ''' end, any exception leaves it untouched.
    ''' </summary>
    Private Sub LoadERAssessments()
        Try
            Dim objGenFunction As New GenFunction()
            Dim strTemplate As String = ""
            ' The Html folder is found under the application root through MapPath, and a backslash
            ' separator is appended.
            Dim strHtmlPath As String = Server.MapPath("~") & "\Html\"
            ' Load HTML content
            Dim fileName = New System.IO.FileInfo(strHtmlPath & "AssessmentCommon.htm")
            Dim fileReader As System.IO.StreamReader
            fileReader = fileName.OpenText()
            ' The template is HTML-decoded before any placeholder is replaced, so entity-encoded
            ' markup in the file becomes real tags.
            strTemplate = Server.HtmlDecode(fileReader.ReadToEnd)
            fileReader.Close()
            Dim strTitleHead As String = " <table width='100%' border='0' class='HeadStyle' align='center' cellspacing='0' cellpadding='0'><tr>" _
                  & "  <td class='HeadStyle' style='text-align: center;' width='92%'>" _
                  & "  <strong>ER Assessment</strong> </td></tr></table>"
            strTemplate = strTemplate.Replace("[Title_Head]", strTitleHead)
            ' Include Hospital Information
            objGenFunction.HospitalInformation(strTemplate, "")
            ' OP Patient Info
            Dim strPTInfo As String = generateOPPatientInfo("OP")
            strTemplate = strTemplate.Replace("[tableIPPatientInfo]", strPTInfo)
            ' No extra information is shown here, so the placeholder is removed instead of being
            ' left in the page as literal text.
            strTemplate = strTemplate.Replace("[AdditionalInfo]", "")

            Dim dtPhysician As New DataTable
            Dim strData As String = ""
            Dim objPhysicianAssesmentBLL As New PhysicianAssesmentBLL
            Dim lngPtNo As Long
            Dim lngOpnKey As Long
            ' The query runs only when both pt_no and opn_key parse as Long, and only the parsed
            ' numbers are put into the filter text. For example, pt_no "123" with opn_key "abc"
            ' skips the query, dtPhysician stays the new empty table, and the assessment block
            ' below is skipped.
            If Long.TryParse(Request("pt_no"), lngPtNo) AndAlso Long.TryParse(Request("opn_key"), lngOpnKey) Then
                dtPhysician = objPhysicianAssesmentBLL.GetPhysicianAssesMaster("PM.PT_NO=" & lngPtNo & " and PM.OPN_KEY=" & lngOpnKey)
            End If

            ' Only the first returned row is read, even when the filter matches several rows.
            If dtPhysician.Rows.Count > 0 Then
                ' The outer table opened here is left open at the end of this block, and the
                ' medicines rows built below continue it.
                strData = strData + "<table width='100%'><tr><td><div style='text-align:left;'>" &
                                                    "<table width=100% margin-top:0px>" &
                                    "<tr style='height:30px;'>" +
                                     "<td><span class='SubHeadStyle'><b>Exam Time :</b></span>&nbsp&nbsp " & HttpUtility.HtmlEncode(Convert.ToString(dtPhysician.Rows(0)("ERC_EXAMTIME"))) & " Hours <td></tr>"
                strData = strData + "<tr style='height:0px;'>" +
                                        "<td><span class='SubHeadStyle'><b>CAD Risk :</b></span>&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp" & HttpUtility.HtmlEncode(Convert.ToString(dtPhysician.Rows(0)("ERC_OTHCADRISK"))) & "</td><td></td></tr> "
                strData = strData + "<tr style='height:30px;'>" +
                                        "<td><span class='SubHeadStyle'><b>LAB:</b></span>&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp" & HttpUtility.HtmlEncode(Convert.ToString(dtPhysician.Rows(0)("ERC_LABOTHER"))) & "</td><td></td></tr> "

                strData = strData + "<tr><td style='height: 15px;width:92%; background-color: rgb(224, 223, 223);' colspan='6'><b>Assessment / Plan</b></td></tr>"

                ' The ECG row shows YES with its interpretation only when the flag is exactly "Y".
                ' Any other value, including DBNull (which ToString turns into ""), shows NO with
                ' an empty interpretation cell.
                If dtPhysician.Rows(0)("ERC_ECG").ToString() = "Y" Then
                    strData = strData & "<tr style='height:30px;'><td><span class='SubHeadStyle'><b>ECG : </b></span>&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp YES</td><td><b>Interpretation :</b> " & HttpUtility.HtmlEncode(dtPhysician.Rows(0)("ERC_ECGINTERPRETATION").ToString()) & " </td></tr> "
                Else
                    strData = strData & "<tr style='height:30px;'><td><span class='SubHeadStyle'><b>ECG : </b></span>&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp&nbsp NO</td><td></td></tr> "
                End If

                ' The X-ray row follows the same rule as ECG: exactly "Y" shows the
                ' interpretation, and anything else shows NO.
                If dtPhysician.Rows(0)("ERC_XRAY").ToString() = "Y" Then
                    strData = strData & "<tr style='height:30px;'><td><span class='SubHeadStyle'><b>X-RAY : </b></span>&nbsp&nbsp&nbspYES</td><td><b>Interpretation :</b> " & HttpUtility.HtmlEncode(dtPhysician.Rows(0)("ERC_XRAYINTERPRETATION").ToString()) & " </td></br></tr> "
                Else
                    strData = strData & "<tr style='height:30px;'><td><span class='SubHeadStyle'><b>X-RAY: </b></span>&nbsp&nbsp&nbsp&nbsp NO</td><td></td></br></tr> "
                End If
                strData = strData + "</table></div></td></tr>"

            End If

            Dim objPrescriptBLL As New PrescriptionBLL()
            Dim dtERMedicines As New DataTable
            ' The visit date is parsed from vsd_date with CDate and reformatted as dd/MM/yyyy
            ' before the call. If vsd_date is missing or cannot be parsed, or pt_no is absent so
            ' Trim has nothing to act on, the exception jumps to the Catch block. In that case
            ' even the assessment section built above is never shown.
            dtERMedicines = objPrescriptBLL.LoadERMedforPR(Request("pt_no").Trim, objGenFunction.GetDateString(CDate(Request("vsd_date")), "dd/MM/yyyy"), Request("opn_key"))

            ' The medicines table has eight header columns, and each row below writes exactly
            ' eight cells so the columns stay aligned.
            If dtERMedicines.Rows.Count > 0 Then
                strData = strData & "<tr style='text-align:left;'><td style='height: 15px;width:92%; background-color: rgb(224, 223, 223);' colspan='6'><b>Emergency Medicine Given</b></td></tr>"
                strData = strData & "<tr><td><table width='100%' class='TableData FS11 TableDataHover' align='left' cellpadding='0' cellspacing='1'>"
                strData = strData & " <tr>"

                strData = strData & "<th class='TableHead'>Time ordered</th>"
                strData = strData & "<th class='TableHead'>Medication</th>"
                strData = strData & "<th class='TableHead'>Dose</th>"
                strData = strData & "<th class='TableHead'>Route</th>"
                strData = strData & "<th class='TableHead'>Ordered by</th>"
                strData = strData & "<th class='TableHead'>Checked by/ ID #</th>"
                strData = strData & "<th class='TableHead'>Given by RN/ ID#</th>"
                strData = strData & "<th class='TableHead'>Time given</th>"
                strData = strData & "</tr>"

                For Each row As DataRow In dtERMedicines.Rows

                    strData = strData & "<tr style='text-align:left;'>"
                    ' Times use the invariant culture with a 12-hour clock and an AM/PM marker.
                    ' For example, an EditTime of 14:05:09 prints as 02:05:09 PM after the
                    ' dd/MM/yyyy date. A DBNull value gives a cell holding only a non-breaking
                    ' space.
                    If Not IsDBNull(row("EditTime")) Then
                        strData = strData & "<td>" & CDate(row("EditTime")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>"
                    Else
                        strData = strData & "<td>&nbsp;</td>"
                    End If

                    ' Text columns are HTML-encoded. A DBNull value still writes a cell (&nbsp;),
                    ' which keeps the later columns in place.
                    If Not IsDBNull(row("FullMedicineName")) Then
                        strData = strData & "<td>" & HttpUtility.HtmlEncode(row("FullMedicineName").ToString()) & "</td>"
                    Else
                        strData = strData & "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(row("Dosage")) Then
                        strData = strData & "<td align='center'>" & HttpUtility.HtmlEncode(row("Dosage").ToString()) & "</td>"
                    Else
                        strData = strData & "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(row("Route")) Then
                        strData = strData & "<td>" & HttpUtility.HtmlEncode(row("Route").ToString()) & "</td>"
                    Else
                        strData = strData & "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(row("OrderedDoc")) Then
                        strData = strData & "<td>" & HttpUtility.HtmlEncode(row("OrderedDoc").ToString()) & "</td>"
                    Else
                        strData = strData & "<td>&nbsp;</td>"
                    End If

                    ' CheckedBy and GivenBy hold user codes. Each non-null code costs one
                    ' GetDatatable lookup, so a row can cause up to two queries. The UserShortName
                    ' from the first match is shown, and a code with no match gives a blank cell.
                    Dim obj As New UserProfileBLL
                    Dim user As New DataTable
                    If Not IsDBNull(row("CheckedBy")) Then
                        ' The code is trimmed, and every single quote in it is doubled so that it
                        ' stays inside the quoted literal of the filter text.
                        user = obj.GetDatatable("A.US_CODE = '" & row("CheckedBy").Trim.Replace("'", "''") & "'")
                        If user.Rows.Count > 0 Then
                            strData = strData & "<td>" & HttpUtility.HtmlEncode(user.Rows(0)("UserShortName").ToString()) & "</td>"
                        Else
                            strData = strData & "<td>&nbsp;</td>"
                        End If
                    Else
                        strData = strData & "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(row("GivenBy")) Then
                        user = obj.GetDatatable("A.US_CODE = '" & row("GivenBy").Trim.Replace("'", "''") & "'")
                        If user.Rows.Count > 0 Then
                            strData = strData & "<td>" & HttpUtility.HtmlEncode(user.Rows(0)("UserShortName").ToString()) & "</td>"
                        Else
                            strData = strData & "<td>&nbsp;</td>"
                        End If
                    Else
                        strData = strData & "<td>&nbsp;</td>"
                    End If

                    If Not IsDBNull(row("GivenTime")) Then
                        strData = strData & "<td>" & CDate(row("GivenTime")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>"
                    Else
                        strData = strData & "<td>&nbsp;</td>"
                    End If
                    strData = strData & "</tr>"
                Next
                ' Closes the medicines table, the cell and row that hold it, and the outer table
                ' opened in the assessment block.
                strData = strData & "</table></td></tr></table>"
            End If

            ' If neither section produced any rows, strData is still "", so [DetailsLink] is
            ' simply removed.
            strTemplate = strTemplate.Replace("[DetailsLink]", strData)
            PatientRecordDiv.InnerHtml = strTemplate


        Catch ex As Exception
            ' A new GenFunction is created here because objGenFunction is declared inside the Try
            ' block and is out of scope in the Catch block. The log line has the same format as
            ' the one in LoadOperationDates.
            Dim o = New GenFunction()
            o.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "Get Gender"
    ''' <summary>
    ''' Turns a one-letter gender code into a label. M, F and T have their own labels. Every other
    ''' value, including an empty string or Nothing, returns "Other", the same as "O".
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String
        Select Case GenderCode
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case "T"
                Return "Transgender"
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function

#End Region

End Class
