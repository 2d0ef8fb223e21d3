Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.IO
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Services
Imports System.Web.Configuration

Partial Class PR_CallFroms
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the infusion/transfusion summary and writes it into PatientRecordDiv. It loads the
    ''' InfusionTransfusion.html template, fills the patient header placeholders, and builds a
    ''' six-column table from the report rows. Any exception is logged in the Catch block, and the
    ''' div is then left unchanged, because assigning it is the last step of the Try.
    ''' </summary>
    Private Sub LoadInfusionTransfusionSummary()
        Dim oGenFunction As New GenFunction
        Try
            Dim dt_Admissions As New DataTable
            Dim dt_PatientInfo As New DataTable
            Dim oIPBLL As New InPatientBLL()
            Dim oInfusionTransReq As New InfusionTransfusionDto()
            Dim oBLL As New InfusionTransfusionBLL()
            Dim dr As DataTableReader
            Dim strHtml As String = ""
            Dim strResult As String = ""
            Dim strRoot As String
            ' MapPath("~") returns the application root with no trailing separator, so the
            ' backslash is added before the Html folder.
            strRoot = Server.MapPath("~") + "\Html\"
            Dim theIF As New FileInfo(strRoot + "InfusionTransfusion.html")
            Dim theSR As StreamReader = theIF.OpenText
            ' The template is decoded once, before any placeholder is filled. The entities that
            ' HtmlEncode produces later are therefore not decoded again and reach the page intact.
            strResult = Server.HtmlDecode(theSR.ReadToEnd())
            theSR.Close()

            ' When IP_NO is absent, row 0 of the admissions list for PT_NO supplies the admission
            ' number. An empty list throws here, and the Catch block logs it.
            If (Request("IP_NO") Is Nothing) Then
                dt_Admissions = oIPBLL.GetPatientAdmissonsList(Request("PT_NO"))
                dt_PatientInfo = oIPBLL.GetInPatientInfo(dt_Admissions.Rows(0)("IP_NO").ToString())
                strResult = strResult.Replace("[IPNO]", Server.HtmlEncode(dt_Admissions.Rows(0)("IP_NO").ToString()))
            Else
                dt_PatientInfo = oIPBLL.GetInPatientInfo(Request.QueryString("IP_NO").ToString())
                strResult = strResult.Replace("[IPNO]", Server.HtmlEncode(Request.QueryString("IP_NO").ToString()))
            End If

            ' The header placeholders are filled only when the patient lookup returns a row.
            ' Otherwise [PNAME], [AGE], [SEX], [BED] and [DATE] stay in the output as literal
            ' text.
            If (dt_PatientInfo.Rows.Count > 0) Then

                ' StrConv with ProperCase capitalises the first letter of each word and lowercases
                ' the rest, so "ABC DEF" becomes "Abc Def".
                strResult = strResult.Replace("[PNAME]", Server.HtmlEncode(StrConv(dt_PatientInfo.Rows(0)("PatientName").ToString(), VbStrConv.ProperCase)))

                strResult = strResult.Replace("[AGE]", Server.HtmlEncode(dt_PatientInfo.Rows(0)("YearAge").ToString()))

                ' A DBNull field replaces its placeholder with an empty string, so the bracketed
                ' token does not appear on the page.
                If (Not IsDBNull(dt_PatientInfo.Rows(0)("Sex"))) Then
                    strResult = strResult.Replace("[SEX]", Server.HtmlEncode(oGenFunction.GetGender(dt_PatientInfo.Rows(0)("Sex"))))
                Else
                    strResult = strResult.Replace("[SEX]", "")
                End If

                If (Not IsDBNull(dt_PatientInfo.Rows(0)("BedNo"))) Then
                    strResult = strResult.Replace("[BED]", Server.HtmlEncode(CStr(dt_PatientInfo.Rows(0)("BedNo"))))
                Else
                    strResult = strResult.Replace("[BED]", "")
                End If

                If (Not IsDBNull(dt_PatientInfo.Rows(0)("AdmitDate"))) Then
                    ' The format gives day/month/year with 12-hour time and an AM/PM designator.
                    strResult = strResult.Replace("[DATE]", Server.HtmlEncode(oGenFunction.GetDateString(dt_PatientInfo.Rows(0)("AdmitDate"), "dd/MM/yyyy hh:mm:ss tt")))
                Else
                    strResult = strResult.Replace("[DATE]", "")
                End If

            End If

            ' The admission number is resolved again by the same rule as above. When IP_NO is
            ' absent, GetPatientAdmissonsList is called a second time.
            If (Request("IP_NO") Is Nothing) Then
                dt_Admissions = oIPBLL.GetPatientAdmissonsList(Request("PT_NO"))
                oInfusionTransReq.IP_NO = dt_Admissions.Rows(0)("IP_NO").ToString()
            Else
                oInfusionTransReq.IP_NO = Request.QueryString("IP_NO").ToString()
            End If

            ' CreateDataReader gives a forward-only reader over the returned table, so rows are
            ' rendered in the order the report returns them.
            dr = oBLL.GetInfusionTransfusionReport(oInfusionTransReq).CreateDataReader()
            strHtml = "<table  cellpadding='2' cellspacing='0' border='1px solid black' width='100%' >"
            strHtml = strHtml & "<tr bgcolor='#e3e2e2'>"
            strHtml = strHtml & "<th style='width:7%'   >DATE</th>"
            strHtml = strHtml & "<th  style='width:40%'  >FLUID/BLOOD/BLOOD PRODUCT</th>"
            strHtml = strHtml & "<th  style='width:20%'  >NAME OF DOCTOR</th>"
            strHtml = strHtml & "<th style='width:10%' >START TIME</th>"
            strHtml = strHtml & "<th style='width:10%' >END TIME</th>"
            strHtml = strHtml & "<th style='width:15%'>NAME OF NURSE</th>"
            strHtml = strHtml & "</tr>"
            ' Each report row becomes one table row with six cells in header order. A DBNull
            ' column still yields an empty cell, which keeps every row aligned with the six
            ' headers.
            While (dr.Read())
                strHtml = strHtml & "<tr bgcolor='white'>"
                If (Not IsDBNull(dr("Date"))) Then
                    strHtml = strHtml & "<td style='text-align: center;padding-left: 5px;' >" & Server.HtmlEncode(CStr(dr("Date"))) & "</td>"
                Else
                    strHtml = strHtml & "<td style='text-align: center;padding-left: 5px;' ></td>"
                End If
                If (Not IsDBNull(dr("ItemList"))) Then
                    strHtml = strHtml & "<td  style='padding-left: 5px;'>" & Server.HtmlEncode(CStr(dr("ItemList"))) & "</td>"
                Else
                    strHtml = strHtml & "<td  style='padding-left: 5px;'></td>"
                End If
                If (Not IsDBNull(dr("DocName"))) Then
                    ' The "Dr." prefix is added only when a doctor name is present. A missing name
                    ' gives a fully empty cell.
                    strHtml = strHtml & "<td style='padding-left: 5px;' >Dr." & Server.HtmlEncode(CStr(dr("DocName"))) & "</td>"
                Else
                    strHtml = strHtml & "<td style='padding-left: 5px;' ></td>"
                End If
                If (Not IsDBNull(dr("StartTime"))) Then
                    strHtml = strHtml & "<td style='padding-left: 5px;' >" & Server.HtmlEncode(CStr(dr("StartTime"))) & "</td>"
                Else
                    strHtml = strHtml & "<td style='padding-left: 5px;' ></td>"
                End If
                If (Not IsDBNull(dr("EndTime"))) Then
                    strHtml = strHtml & "<td style='padding-left: 5px;' >" & Server.HtmlEncode(CStr(dr("EndTime"))) & "</td>"
                Else
                    strHtml = strHtml & "<td style='padding-left: 5px;' ></td>"
                End If
                If (Not IsDBNull(dr("UserName"))) Then
                    strHtml = strHtml & "<td style='padding-left: 5px;' >" & Server.HtmlEncode(CStr(dr("UserName"))) & "</td>"
                Else
                    strHtml = strHtml & "<td style='padding-left: 5px;' ></td>"
                End If
                strHtml = strHtml & "</tr>"
            End While

            strHtml = strHtml & "</table>"
            ' The table markup is inserted without encoding, because each cell value was already
            ' HTML-encoded when it was appended.
            strResult = strResult.Replace("[INFUSIONTRANSFUSIONTABLE]", strHtml)

            PatientRecordDiv.InnerHtml = strResult


        Catch ex As Exception
            ' The log entry records the method name, the exception message and the raw request
            ' URL, which carries IP_NO or PT_NO when they were passed in the query string.
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
