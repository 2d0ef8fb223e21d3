Imports System.Text.RegularExpressions
Imports System.Linq

' Pain, blood sugar, Braden and ER assessments, and the patient reference requests.
Public Class AssessmentTests

    ' A new inpatient with staff and medicines to refer to; returns its PT_NO (the admission is "A" & PT_NO).
    Private Function NewInPatient(ByVal name As String) As Long
        Dim ptNo As Long = NewPatient(name, "F")
        ' ON CONFLICT DO NOTHING lets every test call this helper against the same database. The
        ' third users column is what the ER medicine row shows for the staff who checked and gave
        ' a medicine.
        Sql("INSERT INTO users VALUES ('TU1', 'test nurse', 'nurse1'), ('TU2', 'test sister', 'sister2') ON CONFLICT DO NOTHING")
        ' The pages print brand name and strength: TM1 appears as Calpol, and in the ER list as
        ' Calpol 500 mg.
        Sql("INSERT INTO medicine VALUES ('TM1', 'paracetamol', 'Calpol', '500 mg'), ('TM2', 'ibuprofen', 'Brufen', '400 mg') ON CONFLICT DO NOTHING")
        ' The tests build the admission number themselves as "A" & PT_NO. The reference test
        ' expects this admission date to print as 30/04/2024.
        Admit(ptNo, "A", "2024-04-30 09:00")
        Return ptNo
    End Function

    ' The texts of the cells that follow the cell holding label in its table row, joined with "|".
    Private Function RowAfter(ByVal html As String, ByVal label As String) As String
        ' The search starts just past the label, so the label cell's own closing tag has no '>'
        ' before it inside row and is not matched. IndexOf takes the first occurrence, so the
        ' label must first appear in the wanted row.
        Dim start As Integer = html.IndexOf(label) + label.Length
        ' The row ends at the first </tr> after the label.
        Dim row As String = html.Substring(start, html.IndexOf("</tr>", start) - start)
        ' Each '>text</th>' yields one field and an empty cell yields an empty field, so '|||2'
        ' means the fourth cell holds 2.
        Return String.Join("|", Regex.Matches(row, ">([^<]*)</th>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
    End Function

    <Fact>
    Public Sub PainAssessmentListsEntriesWithTheirMedicines()
        Dim ptNo As Long = NewInPatient("pia pain")
        ' RETURNING pan_slno gives the key that pain_medicine links to; only this first entry gets
        ' medicines.
        Dim first As Integer = CInt(Sql("INSERT INTO pain_assessment (ip_no, pan_cnt, pad_takendate, pan_painscore, pad_takentimeintervention, pan_painscoreintervention, pac_complication, us_code) VALUES (@p0, 1, '2024-05-01 08:30', 7, '2024-05-01 09:30', 3, 'nausea', 'TU1') RETURNING pan_slno", "A" & ptNo))
        Sql("INSERT INTO pain_assessment (ip_no, pan_cnt, pad_takendate, pan_painscore, us_code) VALUES (@p0, 2, '2024-05-02 20:15', 5, 'TU2')", "A" & ptNo)
        ' TM1 (Calpol) is inserted before TM2 (Brufen), yet the page lists Brufen first.
        Sql("INSERT INTO pain_medicine VALUES (@p0, 'TM1'), (@p0, 'TM2')", first)

        Dim html As String = GetPage(SignedInClient(), "FormName=PainAssessment&PT_NO=" & ptNo & "&IP_NO=A" & ptNo)

        Assert.Contains("<strong>Pain Assessment</strong>", html)
        Assert.Contains("General Hospital", html)
        ' Dates print as dd/MM/yyyy and times in 12-hour form. The medicine cell joins brand names
        ' with ', ', and the staff cell shows the user's name rather than the code.
        Assert.Matches("01/05/2024</td>\s*<td[^>]*>08:30 AM</td>\s*<td[^>]*>7</td>\s*<td[^>]*>Brufen, Calpol</td>\s*<td[^>]*>\s*01/05/2024\s*</td>\s*<td[^>]*>\s*09:30 AM\s*</td>\s*<td[^>]*>3</td>\s*<td[^>]*>nausea</td>\s*<td[^>]*>test nurse</td>", html)
        ' 20:15 prints as 08:15 PM, and an entry with no medicines shows -- in the medicine cell.
        Assert.Matches("02/05/2024</td>\s*<td[^>]*>08:15 PM</td>\s*<td[^>]*>5</td>\s*<td[^>]*>--</td>", html)
    End Sub

    <Fact>
    Public Sub BloodSugarChartGroupsReadingsByDayNewestFirst()
        Dim ptNo As Long = NewInPatient("bella sugar")
        ' Two readings fall on 10 June and one on 11 June. The NULL insulin type and dose are
        ' expected to render as empty cells.
        Sql("INSERT INTO blood_sugar (ip_no, bsc_date, time_type, blood_sugar, urine_keto, insu_type, insu_dose, us_code, verified_us_code) VALUES " &
            "(@p0, '2024-06-10 08:00', 'Fasting', 96, 'Nil', NULL, NULL, 'TU1', 'TU2'), " &
            "(@p0, '2024-06-10 13:00', 'Post lunch', 182, 'Trace', 'Actrapid', 6, 'TU1', 'TU2'), " &
            "(@p0, '2024-06-11 07:45', 'Fasting', 110, 'Nil', NULL, NULL, 'TU2', 'TU1')", "A" & ptNo)

        Dim html As String = GetPage(SignedInClient(), "FormName=BloodSugarChart&PT_NO=" & ptNo & "&IP_NO=A" & ptNo)

        Assert.Contains("<strong>Blood Sugar Chart</strong>", html)
        ' Row 1 is the newest reading, 11 June 07:45. Its two staff cells show us_code (TU2, test
        ' sister) then verified_us_code (TU1, test nurse).
        Assert.Matches(">1</td>\s*<td[^>]*>11/06/2024</td>\s*<td[^>]*>Fasting</td>\s*<td[^>]*>07:45 AM</td>\s*<td[^>]*>110</td>\s*<td[^>]*>Nil</td>\s*<td[^>]*></td>\s*<td[^>]*></td>\s*<td[^>]*>test sister</td>\s*<td[^>]*>test nurse</td>", html)
        Assert.Matches(">2</td>\s*<td[^>]*>10/06/2024</td>\s*<td[^>]*>Post lunch</td>\s*<td[^>]*>01:00 PM</td>\s*<td[^>]*>182</td>\s*<td[^>]*>Trace</td>\s*<td[^>]*>Actrapid</td>\s*<td[^>]*>6</td>\s*<td[^>]*>test nurse</td>\s*<td[^>]*>test sister</td>", html)
        ' The earlier 10 June reading shows no date: its date cell holds only &nbsp; runs and two
        ' commas. The date appears only on row 2, the newer reading of that day.
        Assert.Matches(">3</td>\s*<td[^>]*>(&nbsp;)+,,</td>\s*<td[^>]*>Fasting</td>\s*<td[^>]*>08:00 AM</td>\s*<td[^>]*>96</td>", html)
    End Sub

    <Fact>
    Public Sub BradenRiskAssessmentShowsScoresByDateAndShift()
        Dim ptNo As Long = NewInPatient("bree braden")
        Dim ipNo As String = "A" & ptNo
        ' This seeds two mobility scores on 1 July, in shifts M and N, and one nutrition score on
        ' 3 July, in shift E.
        Sql("INSERT INTO braden_score (ip_no, br_date, br_shift, brn_desc, brn_score) VALUES " &
            "(@p0, '2024-07-01 08:00', 'M', 'Mobility: Ability to change and maintain own position', 2), " &
            "(@p0, '2024-07-01 22:00', 'N', 'Mobility: Ability to change and maintain own position', 3), " &
            "(@p0, '2024-07-03 15:00', 'E', 'Nutrition', 4)", ipNo)
        Sql("INSERT INTO braden_intervention (ip_no, br_date, br_shift, nur_desc, nur_score) VALUES (@p0, '2024-07-03 09:00', 'M', 'Heels Protected', 'Y')", ipNo)
        Sql("INSERT INTO braden_turning (ip_no, br_date, br_shift, turndesc, turn_2h, turn_4h) VALUES (@p0, '2024-07-01 08:00', 'M', 'Back Care & Position changes', 'L', 'R')", ipNo)

        Dim html As String = GetPage(SignedInClient(), "FormName=BradenRiskAssessment&PT_NO=" & ptNo & "&IP_NO=" & ipNo)

        Assert.Contains("Braden Risk Assessment Check List", html)
        ' The row has fifteen cells, newest date first. 3 July fills three cells as 03, 07, 24, 1
        ' July fills the next three, and the other nine are empty.
        Assert.Equal("03|07|24|01|07|24|||||||||", RowAfter(html, "Date of Assessment"))
        ' Within a date the shifts run M, E, N, so 1 July M lands in the fourth cell and 1 July N
        ' in the sixth.
        Assert.Equal("|||2||3|||||||||", RowAfter(html, "Mobility: Ability to change and maintain own position"))
        ' 3 July shift E is the second cell.
        Assert.Equal("|4|||||||||||||", RowAfter(html, ">Nutrition"))
        Assert.Equal("Y||||||||||||||", RowAfter(html, ">Heels Protected"))
        ' The turning row is found after its image tag. 1 July M shows the 2-hour value as '2 / L'
        ' in the fourth cell, and the 4-hour value '4 / R' must appear elsewhere on the page.
        Assert.Equal("|||2 / L|||||||||||", RowAfter(html, "TPM.png' />"))
        Assert.Contains(">4 / R</th>", html)
    End Sub

    <Fact>
    Public Sub ERAssessmentShowsThePhysicianAssessmentAndMedicinesGiven()
        Dim ptNo As Long = NewInPatient("erin emergency")
        Sql("UPDATE patient SET ptc_pradd1 = 'pr line & one', ptc_pradd2 = 'pr line two' WHERE pt_no = @p0", ptNo)
        ' The visit key selects the ER assessment and medicines. vsd_date is sent with its space
        ' escaped as %20.
        Dim opnKey As Long = CLng(Sql("INSERT INTO visit (pt_no, vsd_date, do_code, dep_code) VALUES (@p0, '2024-08-01 10:00', 'TDR1', 'TD1') RETURNING opn_key", ptNo))
        Sql("INSERT INTO er_physician_assessment VALUES (@p0, @p1, '2', 'Low', 'CBC normal', 'Y', 'Sinus rhythm', 'N', 'not done')", ptNo, opnKey)
        Sql("INSERT INTO er_medicine (opn_key, itemcode, dosage, route, do_code, edittime, checkedby, givenby, giventime) VALUES (@p0, 'TM1', '1 g', 'IV', 'TDR1', '2024-08-01 10:05', 'TU1', 'TU2', '2024-08-01 10:20')", opnKey)

        Dim html As String = GetPage(SignedInClient(), "FormName=ER-Assessment&PT_NO=" & ptNo & "&opn_key=" & opnKey & "&vsd_date=2024-08-01%2010:00:00")

        Assert.Contains("<strong>ER Assessment</strong>", html)
        ' The stored lower-case name is shown with each word capitalised.
        Assert.Contains("Erin Emergency", html)
        ' The address is HTML-encoded, so & becomes &amp;, but it keeps its stored case.
        Assert.Contains("<strong>pr line &amp; one</strong>", html)
        Assert.Contains("<strong>pr line two</strong>", html)
        ' The [AdditionalInfo] placeholder must not reach the output.
        Assert.DoesNotContain("[AdditionalInfo]", html)
        ' The stored value '2' is shown as 2 Hours.
        Assert.Contains("2 Hours", html)
        Assert.Contains("Low", html)
        Assert.Contains("CBC normal", html)
        Assert.Contains("Sinus rhythm", html)
        ' The medicine cell shows brand plus strength, and the ordering doctor shows by name.
        ' checkedby and givenby show the third users column (nurse1, sister2), and times print
        ' with seconds.
        Assert.Contains("<td>01/08/2024 10:05:00 AM</td><td>Calpol 500 mg</td><td align='center'>1 g</td><td>IV</td><td>test doctor</td><td>nurse1</td><td>sister2</td><td>01/08/2024 10:20:00 AM</td>", html)
    End Sub

    <Fact>
    Public Sub ReferenceRequestsAreNumberedNewestFirst()
        Dim ptNo As Long = NewInPatient("rita reference")
        Sql("UPDATE patient SET ptc_mobile = '0700 111222', ptc_email = 'rita@example.org' WHERE pt_no = @p0", ptNo)
        Sql("INSERT INTO doctor VALUES ('TDR2', 'test ortho', 'MS', 'TD1'), ('TDR3', 'test cardio', 'DM', 'TD1') ON CONFLICT DO NOTHING")
        ' This adds two requests from TDR1: to TDR2 for 1 September and to TDR3 for 5 September.
        Sql("INSERT INTO doctor_reference (pt_no, ip_no, reqdoc_code, doctorto_code, vreqtodate, visitremarks, replyremark, reqtype, visittype) VALUES " &
            "(@p0, @p1, 'TDR1', 'TDR2', '2024-09-01 10:00', 'knee pain', 'physiotherapy', 'Routine', 'Bedside'), " &
            "(@p0, @p1, 'TDR1', 'TDR3', '2024-09-05 11:00', 'chest pain', 'ECG advised', 'Urgent', 'Bedside')", ptNo, "A" & ptNo)

        Dim html As String = GetPage(SignedInClient(), "FormName=PatientReferenceRequests&PT_NO=" & ptNo & "&IP_NO=A" & ptNo)

        Assert.Contains("rita reference", html)
        Assert.Contains("0700 111222", html)
        ' 30/04/2024 is the admission date set by NewInPatient.
        Assert.Contains("30/04/2024", html)
        ' Requests are numbered newest first, so the 5 September request to test cardio is 1 and
        ' the other is 2. Doctors print as 'Dr.' directly followed by the name.
        Assert.Contains("<td align='center'>1</td><td>Dr.test cardio</td><td>Dr.test doctor</td>", html)
        Assert.Contains("chest pain", html)
        Assert.Contains("<td align='center'>2</td><td>Dr.test ortho</td><td>Dr.test doctor</td>", html)
        Assert.Contains("physiotherapy", html)
    End Sub

End Class
