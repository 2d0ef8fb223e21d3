Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Data
Imports System.Web
Imports System.Security.Cryptography
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Class PR_CallFroms
    Inherits System.Web.UI.Page

#Region "Divisions"
    ''' <summary>
    ''' Builds the patient header table that the chart loaders put in place of [tableIPPatientInfo].
    ''' A non-empty type selects the admission-print lookup keyed by the IPNO request value; an
    ''' empty type uses inpatient info keyed by IP_NO, or found through PT_NO. Any exception is
    ''' logged and Nothing is returned.
    ''' </summary>
    Function GenerateIpPatientInfo(Optional ByVal type As String = "") As String

        Dim bizInP As New InPatientBLL
        Dim dt_ret As New DataTable
        Dim dt As New DataTable
        Dim strReturn As String = ""
        Dim gn As New GenFunction
        Dim ds As New DataTable
        Dim Age As String = ""
        Dim dtPatientName As New DataTable
        ' All markup is built up in strReturn inside this Try. An error at any point throws away
        ' the partial markup, because the handler returns Nothing rather than strReturn.
        Try
            If type.Length > 0 Then
                ' This branch reads the IPNO request value, while the address lookup further down
                ' reads IP_NO from the query string. Both must be present for the branch to
                ' finish.
                dtPatientName = bizInP.GetPatientDataForAdmissionPrint(Request("IPNO"))
                strReturn &= "<table width='100%' class='CommonTable  TableData'>"
                strReturn &= "<tbody><tr>"
                strReturn &= "<td bgcolor='#F5F5F5' class='style1'>Patient ID</td>"
                strReturn &= "<td bgcolor='#F5F5F5' class='PatientDetails'>" & HttpUtility.HtmlEncode(Request("PT_NO")) & "</td>"
                strReturn &= "<td bgcolor='#F5F5F5'>Gender / Age</td>"
                ' Rows(0) is read without a row-count check, so an admission lookup that returns
                ' no rows throws here and the method returns Nothing through the handler.
                Age = dtPatientName.Rows(0)("ptc_Sex").ToString() + "/"
                ' Val turns empty or non-numeric text into 0, and each age part is added only when
                ' it is above 0. For sex M, 34 years, 0 months and 5 days the cell reads
                ' "M/34Years 5Days ".
                If (Val(dtPatientName.Rows(0)("ptn_YearAge").ToString()) > 0) Then
                    Age += dtPatientName.Rows(0)("ptn_YearAge").ToString() + "Years "
                End If
                If (Val(dtPatientName.Rows(0)("ptn_MonthAge").ToString()) > 0) Then
                    Age += dtPatientName.Rows(0)("ptn_MonthAge").ToString() + "Months "
                End If
                If (Val(dtPatientName.Rows(0)("ptn_Dayage").ToString()) > 0) Then
                    Age += dtPatientName.Rows(0)("ptn_Dayage").ToString() + "Days "
                End If
                strReturn &= "<td class='PatientDetails'><strong> " & Age & "</strong></td>"
                strReturn &= "</tr>"
                strReturn &= "<tr>"
                strReturn &= "<td width='10%' bgcolor='#F5F5F5'>Patient Name</td>"
                If (Not IsDBNull(dtPatientName.Rows(0)("PatientName"))) Then
                    ' StrConv with ProperCase capitalises the first letter of each word and lowers
                    ' the rest before encoding, so "AB CD" becomes "Ab Cd".
                    strReturn &= "<td width='37%' class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(StrConv(dtPatientName.Rows(0)("PatientName").ToString(), VbStrConv.ProperCase)) & "</strong></td>"
                Else
                    strReturn &= "<td width='37%'><strong></strong></td>"
                End If

                strReturn &= "<td bgcolor='#F5F5F5'>DOB</td>"
                'DOB
                If (Not IsDBNull(dtPatientName.Rows(0)("PTD_DOB"))) Then
                    ' DOB is turned into a string and converted back to Date before formatting, so
                    ' its text must be something CType can parse as a date in the current culture.
                    strReturn &= " <td class='PatientDetails'><strong>" & gn.GetDateString(CType(dtPatientName.Rows(0)("PTD_DOB").ToString(), Date), "dd/MM/yyyy") & "</strong></td>"
                Else
                    strReturn &= " <td><strong></strong></td>"
                End If
                strReturn &= "</tr>"
                strReturn &= " <tr>"
                strReturn &= "<td bgcolor='#F5F5F5' class='style1'>Address</td>"
                ' The address comes from a separate inpatient-info lookup, not from the
                ' admission-print data. When that lookup returns no rows, the Address cell is
                ' written empty.
                dt_ret = bizInP.GetInPatientInfo(Request.QueryString("IP_NO").ToString)
                If dt_ret.Rows.Count > 0 Then
                    If Not IsDBNull(dt_ret.Rows(0)("address1")) Then
                        strReturn &= " <td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dt_ret.Rows(0)("address1")) & "</strong></td>"
                    End If
                Else
                    strReturn &= " <td><strong></strong></td>"
                End If

                'Admit Date
                strReturn &= "<td bgcolor='#F5F5F5'>Admit Date</td>"
                If (Not IsDBNull(dtPatientName.Rows(0)("AdmitDate"))) Then
                    ' The admit date is shown with a 12-hour clock and seconds, while DOB is shown
                    ' as a date only.
                    strReturn &= "<td class='PatientDetails'><strong>" & gn.GetDateString(CType(dtPatientName.Rows(0)("AdmitDate"), Date), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                Else
                    strReturn &= "<td><strong></strong></td>"
                End If
                strReturn &= "</tr>"
                strReturn &= " <tr>"
                strReturn &= "<td bgcolor='#F5F5F5' class='style1'></td>"
                If dt_ret.Rows.Count > 0 Then
                    If Not IsDBNull(dt_ret.Rows(0)("address2")) Then
                        ' address3 is added after a comma only when its string form is non-empty.
                        ' DBNull converts to an empty string, so a missing address3 adds nothing.
                        ' For example, "Main St" and "North" give "Main St,North".
                        strReturn &= "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dt_ret.Rows(0)("address2") & IIf(dt_ret.Rows(0)("address3").ToString = "", "", "," & dt_ret.Rows(0)("address3"))) & "</strong></td>"
                    End If
                Else
                    strReturn &= "<td><strong></strong></td>"
                End If

                strReturn &= "<td bgcolor='#F5F5F5'>Bed</td>"
                If (Not IsDBNull(dtPatientName.Rows(0)("BedNo"))) Then
                    strReturn &= " <td class='PatientDetails'><strong>" & dtPatientName.Rows(0)("BedNo") & "</strong></td>"
                Else
                    strReturn &= " <td><strong></strong></td>"
                End If
                strReturn &= "</tr>"
                strReturn &= "</tr> </tbody></table>"
            Else
                ' With an empty type, the patient data comes from GetInPatientInfo, either
                ' directly from IP_NO or through the admissions list for PT_NO.
                strReturn &= "<table width='100%' class='CommonTable  TableData'>"
                strReturn &= "<tbody><tr>"
                strReturn &= "<td bgcolor='#F5F5F5' class='style1'>Patient ID</td>"
                ' Without IP_NO, the admission number is taken from the first row of the
                ' admissions list for PT_NO. If that list is empty, dt stays the empty table
                ' created above, so none of the detail rows below are written.
                If Request("IP_NO") Is Nothing Then
                    ds = bizInP.GetPatientAdmissonsList(Request("PT_NO"))
                    If ds.Rows.Count > 0 Then
                        dt = bizInP.GetInPatientInfo(ds.Rows(0)("IP_NO").ToString)
                        ' The Patient ID shown is the Pt_No request value, not a database column.
                        ' Request lookups ignore key case, so Pt_No and PT_NO read the same value.
                        strReturn &= "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(Request("Pt_No").ToString()) & "</strong></td>"
                    End If
                Else
                    dt = bizInP.GetInPatientInfo(Request.QueryString("IP_NO").ToString)
                    strReturn &= "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(Request("Pt_No").ToString()) & "</strong></td>"
                End If

                If (dt.Rows.Count > 0) Then
                    strReturn &= "<td bgcolor='#F5F5F5'>Gender / Age</td>"
                    'gender
                    If Not IsDBNull(dt.Rows(0)("Sex")) And Not IsDBNull(dt.Rows(0)("YearAge")) Then
                        ' The cell is filled only when both sex and year age are non-null. Age
                        ' comes before sex, so 34, 0, 5 and "M" give "34 Years, 0 Months, 5
                        ' Days/M". Any sex value other than "M" is shown as "F".
                        strReturn &= "<td class='PatientDetails'><strong> " & dt.Rows(0)("YearAge").ToString() & " Years, " & dt.Rows(0)("MonthAge").ToString() & " Months, " & dt.Rows(0)("DayAge").ToString() & " Days" & "/" & IIf(dt.Rows(0)("Sex") = "M", "M", "F") & "</strong></td>"
                    Else
                        strReturn &= "<td><strong></strong></td>"
                    End If
                    strReturn &= "</tr>"
                    strReturn &= "<tr>"
                    strReturn &= "<td width='10%' bgcolor='#F5F5F5'>Patient Name</td>"
                    If (Not IsDBNull(dt.Rows(0)("PatientName"))) Then
                        strReturn &= "<td width='37%' class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(0)("PatientName").ToString(), VbStrConv.ProperCase)) & "</strong></td>"
                    Else
                        strReturn &= "<td width='37%'><strong></strong></td>"
                    End If

                    strReturn &= "<td bgcolor='#F5F5F5'>DOB</td>"
                    If (Not IsDBNull(dt.Rows(0)("PTD_DOB"))) Then
                        strReturn &= " <td class='PatientDetails'><strong>" & gn.GetDateString(CType(dt.Rows(0)("PTD_DOB").ToString(), Date), "dd/MM/yyyy") & "</strong></td>"
                    Else
                        strReturn &= " <td><strong></strong></td>"
                    End If
                    strReturn &= "</tr>"
                    strReturn &= " <tr>"
                    strReturn &= "<td bgcolor='#F5F5F5' class='style1'>Address</td>"
                    If (Not IsDBNull(dt.Rows(0)("address1"))) Then
                        strReturn &= " <td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dt.Rows(0)("address1")) & "</strong></td>"
                    Else
                        strReturn &= " <td><strong></strong></td>"
                    End If

                    'Admit Date

                    strReturn &= "<td bgcolor='#F5F5F5'>Admit Date</td>"
                    If (Not IsDBNull(dt.Rows(0)("AdmitDate"))) Then
                        strReturn &= "<td class='PatientDetails'><strong>" & gn.GetDateString(CType(dt.Rows(0)("AdmitDate"), Date), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                    Else
                        strReturn &= "<td><strong></strong></td>"
                    End If

                    strReturn &= "</tr>"
                    strReturn &= " <tr>"
                    strReturn &= "<td bgcolor='#F5F5F5' class='style1'></td>"
                    If (Not IsDBNull(dt.Rows(0)("address2"))) Then
                        strReturn &= "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dt.Rows(0)("address2") & IIf(dt.Rows(0)("address3").ToString = "", "", "," & dt.Rows(0)("address3"))) & "</strong></td>"
                    Else
                        strReturn &= "<td><strong></strong></td>"
                    End If

                    strReturn &= "<td bgcolor='#F5F5F5'>Bed</td>"
                    If (Not IsDBNull(dt.Rows(0)("BedNo"))) Then
                        strReturn &= " <td class='PatientDetails'><strong>" & dt.Rows(0)("BedNo") & "</strong></td>"
                    Else
                        strReturn &= " <td><strong></strong></td>"
                    End If
                    strReturn &= "</tr>"
                    ' Region comes from a second patient lookup that uses a filter expression
                    ' built from Pt_No.
                    Dim PatBiz As New PatientBLL
                    Dim tmpDt As DataTable
                    ' Single quotes in Pt_No are doubled so the value stays inside the quoted
                    ' literal of the filter text. For example, a'b becomes a''b.
                    tmpDt = PatBiz.GetPatientList("PT_NO='" + Request("Pt_No").ToString().Replace("'", "''") + "'")

                    strReturn &= "<tr>"
                    strReturn &= "<td bgcolor='#F5F5F5'>Region</td>"
                    ' Rows(0) is read without a count check, so an empty patient list throws and
                    ' the whole header comes back as Nothing. A DBNull region renders as an empty
                    ' cell.
                    strReturn &= "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(IIf(IsDBNull(tmpDt.Rows(0)("REGION")), "", tmpDt.Rows(0)("REGION"))) & "</strong></td>"
                    strReturn &= "<td bgcolor='#F5F5F5'></td>"
                    strReturn &= "<td><strong></strong></td>"
                    strReturn &= "</tr>"

                    strReturn &= "</tr> </tbody></table>"
                End If
            End If

            Return strReturn
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL, along with the exception itself.
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' Nothing signals failure. In the chart loaders, String.Replace with a Nothing
            ' replacement removes the [tableIPPatientInfo] placeholder, so the page still renders
            ' but has no patient header.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds the patient header for either an outpatient or an inpatient context. Mode "OP" reads
    ''' the patient master and the visit list by PT_NO and shows the visit date and mobile number.
    ''' Any other mode follows the inpatient path and shows the admit date and bed. Errors are
    ''' logged and Nothing is returned.
    ''' </summary>
    Function generateOPPatientInfo(Optional ByVal mode As String = "") As String

        Dim bizInP As New InPatientBLL
        Dim dt As New DataTable
        Dim dtPat As New DataTable
        Dim biz As PatientBLL
        Dim bizOpConsult As OpConsultBLL
        Dim strReturn As String = ""
        Dim gn As New GenFunction
        Dim ds As New DataTable

        ' Both business objects are created before the Try, so an exception from either
        ' constructor is not caught by this method's handler.
        biz = New PatientBLL
        bizOpConsult = New OpConsultBLL


        Try

            ' The table and the Patient ID label are opened before the branch, so they are written
            ' even when the lookups below return no rows.
            strReturn &= "<table width='100%' class='CommonTable  TableData'>"
            strReturn &= "<tbody><tr>"
            strReturn &= "<td bgcolor='#F5F5F5' class='style1'>Patient ID</td>"

            If mode = "OP" Then
                'fetch address 
                dtPat = biz.GetPatientById(Request("PT_NO"), "", "", "", "")
                'fetch visit date 
                dt = bizOpConsult.GetOpVisits(Request("PT_NO"), "", 0)
                ' When the patient lookup returns no rows, OP mode writes nothing beyond the
                ' opening table and the Patient ID label.
                If dtPat.Rows.Count > 0 Then
                    strReturn &= "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(Request("pt_no")) & "</strong></td>"


                    strReturn &= "<td bgcolor='#F5F5F5'>Gender / Age</td>"
                    If Not IsDBNull(dtPat.Rows(0)("PTC_SEX")) And Not IsDBNull(dtPat.Rows(0)("PTN_YEARAGE")) Then
                        ' This path puts sex before age, so "M", 34, 0 and 5 give "M/34 Years, 0
                        ' Months, 5 Days". Any sex value other than "M" is shown as "F".
                        strReturn &= "<td class='PatientDetails'><strong>" & IIf(dtPat.Rows(0)("PTC_SEX") = "M", "M", "F") & "/" & dtPat.Rows(0)("PTN_YEARAGE").ToString() & " Years, " & dtPat.Rows(0)("PTN_MONTHAGE").ToString() & " Months, " & dtPat.Rows(0)("PTN_DAYAGE").ToString() & " Days" & "</strong></td>"
                    Else
                        strReturn &= "<td><strong></strong></td>"
                    End If
                    strReturn &= "</tr>"
                    strReturn &= "<tr>"
                    strReturn &= "<td width='10%' bgcolor='#F5F5F5'>Patient Name</td>"
                    If (Not IsDBNull(dtPat.Rows(0)("PTC_PTNAME"))) Then
                        strReturn &= "<td width='37%' class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(StrConv(dtPat.Rows(0)("PTC_PTNAME").ToString(), VbStrConv.ProperCase)) & "</strong></td>"
                    Else
                        strReturn &= "<td width='37%'><strong></strong></td>"
                    End If
                    strReturn &= "<td bgcolor='#F5F5F5'>DOB</td>"

                    If (Not IsDBNull(dtPat.Rows(0)("PTD_DOB"))) Then
                        strReturn &= " <td class='PatientDetails'><strong>" & gn.GetDateString(CType(dtPat.Rows(0)("PTD_DOB").ToString(), Date), "dd/MM/yyyy") & "</strong></td>"
                    Else
                        strReturn &= " <td><strong></strong></td>"
                    End If
                    strReturn &= "</tr>"
                    strReturn &= " <tr>"
                    strReturn &= "<td bgcolor='#F5F5F5' class='style1'>Address</td>"
                    If (Not IsDBNull(dtPat.Rows(0)("PTC_PRADD1"))) Then

                        strReturn &= " <td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dtPat.Rows(0)("PTC_PRADD1")) & "</strong></td>"

                    Else
                        strReturn &= " <td><strong></strong></td>"
                    End If

                    'Patient Visit
                    strReturn &= "<td bgcolor='#F5F5F5'>Visit Date</td>"
                    If (dt.Rows.Count > 0) Then

                        If (Not IsDBNull(dt.Rows(0)("VisitDate"))) Then
                            ' A missing vsd_date is Nothing, and in VB Nothing compares equal to
                            ' "", so the code falls back to the visit row. vsd_date is used only
                            ' when the visit list has a row with a non-null VisitDate; otherwise
                            ' the cell stays empty even if vsd_date was given.
                            If (Request("vsd_date") <> "") Then
                                ' CType parses the request text as a Date, so a vsd_date that
                                ' cannot be parsed throws and the method returns Nothing.
                                strReturn &= "<td class='PatientDetails'><strong>" & gn.GetDateString(CType(Request("vsd_date"), Date), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                            Else
                                strReturn &= "<td class='PatientDetails'><strong>" & gn.GetDateString(CType(dt.Rows(0)("VisitDate"), Date), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                            End If

                        Else
                            strReturn &= "<td><strong></strong></td>"
                        End If
                    Else
                        strReturn &= "<td><strong></strong></td>"
                    End If

                    strReturn &= "</tr>"
                    strReturn &= " <tr>"
                    strReturn &= "<td bgcolor='#F5F5F5' class='style1'></td>"

                    If (Not IsDBNull(dtPat.Rows(0)("PTC_PRADD2"))) Then
                        ' address2 and address3 are joined the same way as in the inpatient
                        ' header, using the patient master columns PTC_PRADD2 and PTC_PRADD3.
                        strReturn &= "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dtPat.Rows(0)("PTC_PRADD2") & IIf(dtPat.Rows(0)("PTC_PRADD3").ToString = "", "", "," & dtPat.Rows(0)("PTC_PRADD3"))) & "</strong></td>"
                    Else
                        strReturn &= "<td><strong></strong></td>"
                    End If

                    strReturn &= "<td bgcolor='#F5F5F5'>Mobile Number</td>"
                    ' The Mobile Number cell is filled from the PTC_KINCONTACTNO column and is
                    ' HTML-encoded.
                    If (Not IsDBNull(dtPat.Rows(0)("PTC_KINCONTACTNO"))) Then
                        strReturn &= " <td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dtPat.Rows(0)("PTC_KINCONTACTNO")) & "</strong></td>"
                    Else
                        strReturn &= " <td><strong></strong></td>"
                    End If
                    strReturn &= "</tr>"
                    strReturn &= "</tr> </tbody></table>"
                End If

            Else

                ' Without IP_NO, the admission is taken from the first admissions row for pt_no.
                ' If there is none, GetPatientById is called with the current mode, and the IP_NO
                ' column of its first row is used instead.
                If Request("IP_NO") Is Nothing Then
                    ds = bizInP.GetPatientAdmissonsList(Request("pt_no"))
                    If ds.Rows.Count > 0 Then
                        dt = bizInP.GetInPatientInfo(ds.Rows(0)("IP_NO").ToString)
                        If dt.Rows.Count > 0 Then
                            ' In this path the Patient ID comes from the PatientNo column of the
                            ' inpatient row, not from the request.
                            strReturn &= "<td><strong>" & dt.Rows(0)("PatientNo").ToString & "</strong></td>"
                        End If

                    Else
                        ds = biz.GetPatientById(Request("PT_NO"), mode, "", "", "")
                        If ds.Rows.Count > 0 Then
                            dt = bizInP.GetInPatientInfo(ds.Rows(0)("IP_NO").ToString)
                            If dt.Rows.Count > 0 Then
                                strReturn &= "<td class='PatientDetails'><strong>" & dt.Rows(0)("PatientNo").ToString & "</strong></td>"
                            End If
                        End If
                    End If
                Else
                    ' The Is Nothing test above also sees form and cookie values, but this line
                    ' reads only the query string. IP_NO must therefore be in the URL; otherwise
                    ' ToString throws and Nothing is returned.
                    dt = bizInP.GetInPatientInfo(Request.QueryString("IP_NO").ToString)
                    strReturn &= "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(Request("pt_no")) & "</strong></td>"

                End If
                ' If dt is still empty here, only the opening table and the Patient ID cells are
                ' returned.
                If dt.Rows.Count > 0 Then
                    strReturn &= "<td bgcolor='#F5F5F5'>Gender / Age</td>"

                    If Not IsDBNull(dt.Rows(0)("Sex")) And Not IsDBNull(dt.Rows(0)("YearAge")) Then
                        strReturn &= "<td class='PatientDetails'><strong> " & dt.Rows(0)("YearAge").ToString() & " Years, " & dt.Rows(0)("MonthAge").ToString() & " Months, " & dt.Rows(0)("DayAge").ToString() & " Days" & "/" & IIf(dt.Rows(0)("Sex") = "M", "M", "F") & "</strong></td>"
                    Else
                        strReturn &= "<td><strong></strong></td>"
                    End If

                    strReturn &= "</tr>"
                    strReturn &= "<tr>"
                    strReturn &= "<td width='10%' bgcolor='#F5F5F5'>Patient Name</td>"
                    If (Not IsDBNull(dt.Rows(0)("PatientName"))) Then
                        strReturn &= "<td width='37%' class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(StrConv(dt.Rows(0)("PatientName").ToString(), VbStrConv.ProperCase)) & "</strong></td>"
                    Else
                        strReturn &= "<td width='37%'><strong></strong></td>"
                    End If
                    strReturn &= "<td bgcolor='#F5F5F5'>DOB</td>"

                    If (Not IsDBNull(dt.Rows(0)("PTD_DOB"))) Then
                        strReturn &= " <td class='PatientDetails'><strong>" & gn.GetDateString(CType(dt.Rows(0)("PTD_DOB").ToString(), Date), "dd/MM/yyyy") & "</strong></td>"
                    Else
                        strReturn &= " <td><strong></strong></td>"
                    End If
                    strReturn &= "</tr>"
                    strReturn &= " <tr>"
                    strReturn &= "<td bgcolor='#F5F5F5' class='style1'>Address</td>"
                    If (Not IsDBNull(dt.Rows(0)("address1"))) Then

                        strReturn &= " <td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dt.Rows(0)("address1")) & "</strong></td>"

                    Else
                        strReturn &= " <td><strong></strong></td>"

                    End If



                    strReturn &= "<td bgcolor='#F5F5F5'>Admit Date</td>"

                    If (Not IsDBNull(dt.Rows(0)("AdmitDate"))) Then

                        strReturn &= "<td class='PatientDetails'><strong>" & gn.GetDateString(CType(dt.Rows(0)("AdmitDate"), Date), "dd/MM/yyyy hh:mm:ss tt") & "</strong></td>"
                    Else
                        strReturn &= "<td><strong></strong></td>"
                    End If

                    strReturn &= "</tr>"
                    strReturn &= " <tr>"
                    strReturn &= "<td bgcolor='#F5F5F5' class='style1'></td>"
                    If (Not IsDBNull(dt.Rows(0)("address2"))) Then
                        ' Here address3 is added directly after address2, with no separator,
                        ' whenever it is not DBNull. For example, "Main St" and "North" give "Main
                        ' StNorth".
                        strReturn &= "<td class='PatientDetails'><strong>" & HttpUtility.HtmlEncode(dt.Rows(0)("address2") & IIf(IsDBNull(dt.Rows(0)("address3")), "", dt.Rows(0)("address3"))) & "</strong></td>"
                    Else
                        strReturn &= "<td><strong></strong></td>"
                    End If
                    strReturn &= "<td bgcolor='#F5F5F5'>Bed</td>"

                    If (Not IsDBNull(dt.Rows(0)("BedNo"))) Then
                        strReturn &= " <td class='PatientDetails'><strong>" & dt.Rows(0)("BedNo") & "</strong></td>"

                    Else
                        strReturn &= " <td><strong></strong></td>"
                    End If
                    strReturn &= "</tr>"
                    strReturn &= "</tr> </tbody></table>"
                End If
            End If
            Return strReturn
        Catch ex As Exception
            gn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            ' As in the inpatient header, Nothing signals failure, and the caller's placeholder
            ' replacement then removes the placeholder.
            Return Nothing
        End Try

    End Function

#End Region

End Class
