' Builds the printable vital-signs page for one inpatient. It reads the vitals.htm template, fills
' its placeholders with patient and hospital details, loads that patient's vital-sign rows for the
' IP_NO request value, and renders them as an HTML table in place of [DetailsLink]. The hospital
' settings are fetched before the table is built because the temperature unit decides both a
' header cell and the column read for each row. Any exception is logged and not rethrown, so
' PatientRecordDiv keeps whatever it held before.
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Class PR_CallFroms
    Inherits System.Web.UI.Page

    Public Sub LoadVitalInfo()
        Try
            Dim dtIpVitalsign As New DataTable

            Dim strBuilder As New StringBuilder
            Dim objGenfun As New GenFunction
            Dim strIpPatientInfo As String = ""
            Dim objHospitalSettingsDto As New HospitalSettingsDto
            Dim strContents As String = ""
            Dim objSettingBl As New SettingsBLL

            ' The template is resolved under the application root's Html folder, so vitals.htm
            ' must exist there; otherwise OpenText throws and control goes straight to the logging
            ' handler.
            Dim physicalPath As String = Server.MapPath("~") & "\Html\"
            Dim fileThisFile As System.IO.FileInfo
            fileThisFile = New System.IO.FileInfo(physicalPath + "vitals.htm")
            Dim objstreamreader As System.IO.StreamReader
            objstreamreader = fileThisFile.OpenText()
            ' The whole template is HTML-decoded before any placeholder is replaced, so encoded
            ' markup in the file becomes live markup; the inserted fragments are added after
            ' decoding and are not decoded again.
            strContents = Server.HtmlDecode(objstreamreader.ReadToEnd())
            objstreamreader.Close()
            objHospitalSettingsDto = objSettingBl.GetHospitalSettings()
            ' The fragment returned here replaces every [tableIPPatientInfo] token in the
            ' template, since String.Replace substitutes all occurrences.
            strIpPatientInfo = GenerateIpPatientInfo("")
            strContents = strContents.Replace("[tableIPPatientInfo]", strIpPatientInfo)
            objGenfun.HospitalInformation(strContents, "")


            Dim objIpVitalSignsBll As New IPVitalSignsBLL
            ' This outer div is opened whatever the query returns and closed near the end, so
            ' [DetailsLink] always receives at least an empty wrapper even when there are no rows.
            strBuilder.AppendLine("<div  style='margin:auto;'>")
            ' Request.Item returns Nothing when IP_NO is absent, and calling ToString on it
            ' throws, which ends up in the Catch block with the page left unfilled.
            dtIpVitalsign = objIpVitalSignsBll.GetIPPatientVitals(Request.Item("IP_NO").ToString(), Date.MinValue, "")
            ' The heading and the two inner wrapper divs are written only when rows exist; the
            ' matching closing tags are inside the same condition further down, so the nesting
            ' stays balanced in both cases.
            If (Not (dtIpVitalsign Is Nothing)) Then
                If dtIpVitalsign.Rows.Count > 0 Then
                    strBuilder.AppendLine("<div class='TSDashBoard W98 LGBorder LGShadow W98' style='overflow: visible'> ")
                    strBuilder.AppendLine("<h4 style='background-color: transparent;color:#C71585;font-weight: bold;float:left;text-align:left;margin:0px;'>" + "Vital Signs" + "</h4>")
                    strBuilder.AppendLine("<div class='DashContent' style='margin-bottom: 0px; overflow: visible'>")
                End If
            End If

            If (Not (dtIpVitalsign Is Nothing)) Then
                If dtIpVitalsign.Rows.Count > 0 Then
                    strBuilder.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")

                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td class='TableHead'>Date & Time</td>")
                    strBuilder.AppendLine("<td class='TableHead'>BP<br>(mm/Hg)</td>")
                    strBuilder.AppendLine("<td class='TableHead'>Pulse<br>(/min)</td>")

                    ' Any value other than exactly "C", including Nothing (compared as an empty
                    ' string in VB), falls to the Fahrenheit header. The same test is repeated for
                    ' every row, so the header and the value column always agree.
                    If objHospitalSettingsDto.DefaultUnitOfTemp = "C" Then
                        strBuilder.AppendLine("<td class='TableHead'>TMP<br>(<sup>o</sup>C)</td>")
                    Else
                        strBuilder.AppendLine("<td class='TableHead'>TMP<br>(<sup>o</sup>F)</td>")
                    End If
                    strBuilder.AppendLine("<td class='TableHead'>RSP<br>(/min)</td>")
                    strBuilder.AppendLine("<td class='TableHead'>SPCO<br><sub>2</sub>(%)</td>")
                    strBuilder.AppendLine("<td class='TableHead'>PCO<br><sub>2</sub>(%)</td>")
                    strBuilder.AppendLine("<td class='TableHead'>CVP<br>(mm/H<sub>2</sub>O)</td>")
                    strBuilder.AppendLine("<td class='TableHead'>ETCO<br><sub>2</sub>(%)</td>")
                    strBuilder.AppendLine("<td class='TableHead'>HCO<br><sub>3</sub>(%)</td>")
                    strBuilder.AppendLine("<td class='TableHead'>pH<br>(mol/L)</td>")
                    strBuilder.AppendLine("<td class='TableHead'>FHS<br>(bpm)</td>")
                    strBuilder.AppendLine("<td class='TableHead' title='Head Circumference'>H C<br>(cm)</td>")
                    strBuilder.AppendLine("<td class='TableHead' title='Apgar Score' >A S<br></td>")
                    strBuilder.AppendLine("<td class='TableHead' title='Abdominal Girth'>A G <br>(cm)</td>")
                    strBuilder.AppendLine("<td class='TableHead' style='Width:10%'>Bowel Washing</td>")
                    strBuilder.AppendLine("</tr>")
                    ' Each row writes its cells in the same order as the header cells above, so
                    ' adding or moving a column means changing both places together.
                    For Each drIpvitalsign As DataRow In dtIpVitalsign.Rows

                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td style='color:navy;' class='TableData'>")
                        ' Left 10 and Right 8 split the requested "dd/MM/yyyy hh:mm tt" pattern
                        ' into its 10-character date and 8-character time parts, for example a
                        ' time such as "02:45 PM". The split depends on GetDateString returning
                        ' exactly that pattern.
                        Dim vitalDate As String = objGenfun.GetDateString(drIpvitalsign("VTD_DATE"), "dd/MM/yyyy hh:mm tt")
                        strBuilder.AppendLine("<span style='color:#1644A1;'>" + Microsoft.VisualBasic.Left(vitalDate, 10) + "</span>")
                        strBuilder.AppendLine("<span style='color:maroon;'>" + Microsoft.VisualBasic.Right(vitalDate, 8) + "</span>")
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td class='TableData' style='text-align:center'>")

                        ' Systolic and diastolic share one cell. With values 120 and 80 the cell
                        ' holds "120" followed by "/80" on the next line, which the browser shows
                        ' with a space between them. A null systolic leaves only "/80", and both
                        ' null leave the cell empty.
                        If (Not (IsDBNull(drIpvitalsign("SBP")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("SBP").ToString()))
                        End If
                        If (Not (IsDBNull(drIpvitalsign("DBP")))) Then
                            strBuilder.AppendLine("/" & Server.HtmlEncode(drIpvitalsign("DBP").ToString()))
                        End If
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td class='TableData' style='text-align:center'>")
                        If (Not (IsDBNull(drIpvitalsign("Pulse")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("Pulse").ToString()))
                        End If
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td class='TableData' style='text-align:center'>")
                        ' Celsius readings come from the Temperature column and all others from
                        ' FarenHeat, matching the header chosen before the loop.
                        If objHospitalSettingsDto.DefaultUnitOfTemp = "C" Then
                            If (Not (IsDBNull(drIpvitalsign("Temperature")))) Then
                                strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("Temperature").ToString()))
                            End If
                        Else
                            If (Not (IsDBNull(drIpvitalsign("FarenHeat")))) Then
                                strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("FarenHeat").ToString()))
                            End If
                        End If
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td class='TableData' style='text-align:center'>")
                        ' Like every measurement below, a DBNull value leaves the cell empty.
                        ' Non-null values are HTML-encoded so text stored in the database cannot
                        ' inject markup into the page.
                        If (Not (IsDBNull(drIpvitalsign("Respiration")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("Respiration").ToString()))
                        End If
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td class='TableData'style='text-align:center'>")
                        If (Not (IsDBNull(drIpvitalsign("SPO2")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("SPO2").ToString()))
                        End If
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td class='TableData'style='text-align:center'>")
                        If (Not (IsDBNull(drIpvitalsign("PCO2")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("PCO2").ToString()))
                        End If
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td class='TableData'style='text-align:center'>")
                        If (Not (IsDBNull(drIpvitalsign("CVP")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("CVP").ToString()))
                        End If
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td class='TableData'style='text-align:center'>")
                        If (Not (IsDBNull(drIpvitalsign("ETCO2")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("ETCO2").ToString()))
                        End If
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td class='TableData'style='text-align:center'>")
                        If (Not (IsDBNull(drIpvitalsign("HCO3")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("HCO3").ToString()))
                        End If
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td class='TableData'style='text-align:center'>")
                        If (Not (IsDBNull(drIpvitalsign("PH")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("PH").ToString()))
                        End If

                        ' Values from FHS onward cover the fetal, newborn and abdominal columns;
                        ' each is read by its own column name, so a renamed column in the query
                        ' result throws inside the loop and is logged.
                        strBuilder.AppendLine("<td class='TableData'style='text-align:center'>")
                        If (Not (IsDBNull(drIpvitalsign("FHS")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("FHS").ToString()))
                        End If
                        strBuilder.AppendLine("</td>")

                        strBuilder.AppendLine("<td class='TableData'style='text-align:center'>")
                        If (Not (IsDBNull(drIpvitalsign("VTN_HC")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("VTN_HC").ToString()))
                        End If

                        strBuilder.AppendLine("<td class='TableData'style='text-align:center'>")
                        If (Not (IsDBNull(drIpvitalsign("VTN_APGAR")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("VTN_APGAR").ToString()))
                        End If

                        strBuilder.AppendLine("<td class='TableData'style='text-align:center'>")
                        If (Not (IsDBNull(drIpvitalsign("VTN_ABDOMGIRTH")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("VTN_ABDOMGIRTH").ToString()))
                        End If

                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td class='TableData'style='text-align:center'>")
                        ' Bowel washing is written as whatever text the column holds, encoded like
                        ' the numeric readings.
                        If (Not (IsDBNull(drIpvitalsign("BowelWash")))) Then
                            strBuilder.AppendLine(Server.HtmlEncode(drIpvitalsign("BowelWash").ToString()))
                        End If
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("</tr>")

                    Next
                    ' These close the table and the two wrapper divs opened only when rows
                    ' existed.
                    strBuilder.AppendLine("</table>")
                    strBuilder.AppendLine("</div>")
                    strBuilder.AppendLine("</div>")
                End If
            End If
            ' This closes the outer div that was opened unconditionally.
            strBuilder.AppendLine("</div>")
            ' The finished fragment replaces every [DetailsLink] token, and the fully substituted
            ' template becomes the div's inner HTML.
            strContents = strContents.Replace("[DetailsLink]", strBuilder.ToString())
            PatientRecordDiv.InnerHtml = strContents
        Catch ex As Exception
            ' The log entry records the current method name, the exception message and the raw
            ' request URL. The exception itself is swallowed, so the user sees no error and no
            ' vitals table.
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
