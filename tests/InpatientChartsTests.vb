''' <summary>
''' Checks the inpatient chart pages: infusions and transfusions, doctors' orders, vital signs and
''' the initial assessment. Each test makes a patient with a C admission, inserts rows under that
''' admission's number, fetches the page while signed in and matches exact HTML fragments. The
''' vital-signs test also switches the hospital's temperature unit and restores the saved value in a
''' Finally block, so the shared setting is put back even when an assertion fails.
''' </summary>
Public Class InpatientChartsTests

    <Fact>
    Public Sub InfusionTransfusionListsTheAdmissionsInfusionsWithOrWithoutIpNo()
        Dim ptNo As Long = NewPatient("ann infusion", "F")
        Dim ipNo As String = Admit(ptNo, "C", "2024-05-02 08:30", "B-7")
        ' This second admission is created later but dated earlier. Without IP_NO, the page must
        ' still pick the 2024 admission.
        Admit(ptNo, "O", "2023-01-01 08:00")
        Sql("INSERT INTO users (us_code, us_name) VALUES ('TNU1', 'nurse nora') ON CONFLICT DO NOTHING")
        ' The second infusion has no end time, so its row is checked only up to the item text.
        Sql("INSERT INTO infusion_transfusion (ip_no, itemlist, do_code, starttime, endtime, us_code) VALUES (@p0, 'Normal Saline 500 ml', 'TDR1', '2024-05-02 09:15', '2024-05-02 13:45', 'TNU1'), (@p0, 'Packed Red Cells 1 unit', 'TDR1', '2024-05-03 22:00', NULL, 'TNU1')", ipNo)
        Dim client As HttpClient = SignedInClient()

        ' The same expectations must hold both with and without IP_NO in the query.
        For Each query As String In {"IP_NO=" & ipNo & "&PT_NO=" & ptNo, "PT_NO=" & ptNo}
            Dim html As String = GetPage(client, "FormName=InfusionTransfusion&" & query)

            Assert.Contains("<td>" & ipNo & "</td>", html)
            Assert.Contains("Ann Infusion", html)
            Assert.Contains("B-7", html)
            ' Cells are matched exactly, including the double space in the item cell's tag. 13:45
            ' prints as 01:45 PM, and the doctor as 'Dr.' plus the name.
            Assert.Contains(">02/05/2024</td><td  style='padding-left: 5px;'>Normal Saline 500 ml</td><td style='padding-left: 5px;' >Dr.test doctor</td><td style='padding-left: 5px;' >09:15 AM</td><td style='padding-left: 5px;' >01:45 PM</td><td style='padding-left: 5px;' >nurse nora</td>", html)
            Assert.Contains(">03/05/2024</td><td  style='padding-left: 5px;'>Packed Red Cells 1 unit</td>", html)
        Next
    End Sub

    <Fact>
    Public Sub DoctorsOrdersShowsEachConsultationsInvestigationsAndMedicines()
        Dim ptNo As Long = NewPatient("olga orders", "F")
        Dim ipNo As String = Admit(ptNo, "C", "2024-05-02 08:30", "B-7")
        Sql("INSERT INTO medicine (itemcode, genericname, medicinename) VALUES ('TPCM', 'paracetamol', 'calpol') ON CONFLICT DO NOTHING")
        Dim firstKey As Long = CLng(Sql("INSERT INTO ip_consultation (ip_no, vsd_date, do_code, othrinvestigation) VALUES (@p0, '2024-05-02 10:00', 'TDR1', 'chest x-ray if febrile') RETURNING opn_key", ipNo))
        Dim secondKey As Long = CLng(Sql("INSERT INTO ip_consultation (ip_no, vsd_date, do_code, advice) VALUES (@p0, '2024-05-04 11:00', 'TDR1', 'plenty of fluids') RETURNING opn_key", ipNo))
        Sql("INSERT INTO investigation (opn_key, procname, description, remarks, reqdate) VALUES (@p0, 'PROCEDURE', 'complete blood count', 'fasting', '2024-05-02 10:05')", firstKey)
        ' RETURNING mr_slno gives the key that multi_dosage links to. multiplefreq true, period 5
        ' with type D, and adv_status 3 should print as Morning 5D, 5 Days and Stop After Course.
        Dim requestNo As Long = CLng(Sql("INSERT INTO medicine_request (opn_key, itemcode, reqdate, dosage, multiplefreq, route, period, periodtype, total_qty, adv_status) VALUES (@p0, 'TPCM', '2024-05-04 11:10', '1', true, 'Oral', 5, 'D', 10, 3) RETURNING mr_slno", secondKey))
        Sql("INSERT INTO multi_dosage (mr_slno, mutidosagedesc, period, periodtype, dose) VALUES (@p0, 'Morning', 5, 'D', 2)", requestNo)

        Dim html As String = GetPage(SignedInClient(), "FormName=DoctorsOrders&IP_NO=" & ipNo & "&PT_NO=" & ptNo)

        Assert.Contains(">02/05/2024</td>", html)
        Assert.Contains(">04/05/2024</td>", html)
        Assert.Contains("Dr. test doctor", html)
        ' procname PROCEDURE prints as INVESTIGATIVE PROCEDURE, and the lower-case description is
        ' title-cased.
        Assert.Contains("INVESTIGATIVE PROCEDURE", html)
        Assert.Contains(">Complete Blood Count</td>", html)
        Assert.Contains("chest x-ray if febrile", html)
        ' Generic and brand names are both capitalised, generic first with the brand in brackets.
        Assert.Contains("Paracetamol (Calpol)", html)
        Assert.Contains("Morning 5D", html)
        Assert.Contains("5 Days", html)
        Assert.Contains("Stop After Course", html)
        Assert.Contains("plenty of fluids", html)

        ' An admission with no consultations must still render the page with the patient's name.
        Dim withoutConsultations As String = Admit(ptNo, "E", "2024-06-01 08:30")
        Assert.Contains("Olga Orders", GetPage(SignedInClient(), "FormName=DoctorsOrders&IP_NO=" & withoutConsultations & "&PT_NO=" & ptNo))
    End Sub

    <Fact>
    Public Sub VitalSignsListsTheReadingsInTheSettingsTemperatureUnit()
        Dim ptNo As Long = NewPatient("vera vitals", "F")
        Dim ipNo As String = Admit(ptNo, "C", "2024-05-02 08:30", "B-7")
        Sql("INSERT INTO vitals (ip_no, vtd_date, sbp, dbp, pulse, temperature, bowelwash) VALUES (@p0, '2024-05-02 09:05', 128, 84, 76, 38.5, 'washed twice'), (@p0, '2024-05-02 21:40', 117, 73, 69, 37.2, NULL)", ipNo)
        Dim client As HttpClient = SignedInClient()
        Dim query As String = "FormName=VitalSigns&IP_NO=" & ipNo & "&PT_NO=" & ptNo

        Dim html As String = GetPage(client, query)
        ' With the setting in Celsius, the header shows °C and the stored 38.5 appears unchanged.
        Assert.Contains("TMP<br>(<sup>o</sup>C)", html)
        Assert.Contains(">02/05/2024</span>", html)
        Assert.Contains(">09:05 AM</span>", html)
        Assert.Contains(">09:40 PM</span>", html)
        ' Systolic and diastolic are split by a line break before the slash.
        Assert.Contains("128" & Environment.NewLine & "/84", html)
        Assert.Contains("117" & Environment.NewLine & "/73", html)
        Assert.Contains("38.5", html)
        Assert.Contains("washed twice", html)

        ' The current value is kept so the Finally block can restore the shared setting whatever
        ' happens.
        Dim unit As Object = Sql("SELECT defaultunitoftemp FROM hospital_settings")
        Try
            Sql("UPDATE hospital_settings SET defaultunitoftemp = 'F'")
            html = GetPage(client, query)
            Assert.Contains("TMP<br>(<sup>o</sup>F)", html)
            ' 38.5 °C converts to 38.5 × 9 / 5 + 32 = 101.3 °F, and the Celsius figure must no
            ' longer appear.
            Assert.Contains("101.3", html)
            Assert.DoesNotContain("38.5", html)
        Finally
            Sql("UPDATE hospital_settings SET defaultunitoftemp = @p0", unit)
        End Try
    End Sub

    <Fact>
    Public Sub InitialAssessmentShowsTheAdmissionAssessment()
        Dim ptNo As Long = NewPatient("ida assessment", "F")
        Dim ipNo As String = Admit(ptNo, "C", "2024-05-02 08:30", "B-7")
        Sql("INSERT INTO users (us_code, us_name) VALUES ('TNU2', 'nurse nell') ON CONFLICT DO NOTHING")
        Sql("INSERT INTO initial_assessment (ip_no, nac_type, admissiondiagonisedesc, nac_ambstatus, nac_allergy, nac_orddocode, nac_vulner, nan_bradenscore, nan_painscore, nac_nutritype, nac_nutricat, nac_nutricatrem, nac_vitals, nac_fluidbal, us_code) VALUES (@p0, 'admission', 'acute appendicitis', 'Walking', 'penicillin', 'TDR1', 'Elderly|Bedridden|Confused', 18, 3, 'Oral', 'Normal', 'soft diet', '4 hourly', 'strict', 'TNU2')", ipNo)

        Dim html As String = GetPage(SignedInClient(), "FormName=InitialAssessment&IP_NO=" & ipNo & "&PT_NO=" & ptNo)

        Assert.Contains("Consultant : test doctor", html)
        Assert.Contains("acute appendicitis", html)
        Assert.Contains("Walking", html)
        Assert.Contains("penicillin", html)
        ' The pipe-separated 'Elderly|Bedridden|Confused' prints as prose: commas between items,
        ' 'and' before the last, and a closing full stop.
        Assert.Contains("Elderly, Bedridden and Confused.", html)
        Assert.Contains("Braden Scale - 18", html)
        ' Pain score 3 becomes the image file name 3.png.
        Assert.Contains("<img style='vertical-align:middle;' src='../PR/PainScores/3.png' />", html)
        ' Nutrition type, category and remark are joined with ' - '.
        Assert.Contains("Oral - Normal - soft diet", html)
        Assert.Contains("[ Vital Signs - 4 hourly ] and [ Fluid Balance - strict ]", html)
        Assert.Contains("nurse nell", html)
    End Sub

End Class
