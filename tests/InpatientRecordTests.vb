Public Class InpatientRecordTests

    Private Sub AddDiagnoses(ByVal ipNo As String)
        ' ON CONFLICT DO NOTHING lets both tests that call this share the ICD rows.
        Sql("INSERT INTO icd (icd_code, icc_desc) VALUES ('K35', 'acute appendicitis'), ('K37', 'unspecified appendicitis') ON CONFLICT DO NOTHING")
        ' K37 is type 1 and K35 is type 2; the pages print '? ' before the type 1 code only.
        Sql("INSERT INTO ip_diagnosis (ip_no, icd_code, icd_type) VALUES (@p0, 'K37', 1), (@p0, 'K35', 2)", ipNo)
    End Sub

    <Fact>
    Public Sub AdmissionShowsTheAdmissionWithItsDischargeDiagnosis()
        Dim ptNo As Long = NewPatient("anna admitted", "F")
        Dim ipNo As String = Admit(ptNo, "I", "2024-05-02 09:30", "B1")
        Sql("UPDATE admission SET roomtype = 'semi private', iprefdoctor = 'dr rao', disstatus = 'Recovered' WHERE ip_no = @p0", ipNo)
        Sql("UPDATE patient SET ptc_loadd1 = 'rose & crown lane' WHERE pt_no = @p0", ptNo)
        AddDiagnoses(ipNo)

        Dim html As String = GetPage(SignedInClient(), "FormName=Admission&PT_NO=" & ptNo & "&IP_NO=" & ipNo)

        Assert.Contains("Anna Admitted", html)
        ' The admission page title-cases the address and HTML-encodes the ampersand.
        Assert.Contains("Rose &amp; Crown Lane", html)
        Assert.Contains("Semi Private", html)
        Assert.Contains("Dr Rao", html)
        ' The admission time prints with seconds and AM/PM.
        Assert.Contains("02/05/2024 09:30:00 AM", html)
        ' Each diagnosis sits in bold after a line feed, written as code - description.
        Assert.Contains("<b>? " & vbLf & "K37 - unspecified appendicitis</b>", html)
        Assert.Contains("<b>" & vbLf & "K35 - acute appendicitis</b>", html)
        Assert.Contains("Recovered", html)
    End Sub

    <Fact>
    Public Sub NursingNoteListsTheNotes()
        Dim ptNo As Long = NewPatient("nina nursed", "F")
        Dim ipNo As String = Admit(ptNo, "I", "2024-05-02 09:30", "B1")
        Sql("INSERT INTO users (us_code, us_name) VALUES ('TN1', 'nurse joy') ON CONFLICT DO NOTHING")
        Sql("INSERT INTO nursing_note (ip_no, nursingnote_date, planof_action, nursing_note, us_code) VALUES (@p0, '2024-05-02 10:15', 'watch pain', 'settled well', 'TN1'), (@p0, '2024-05-03 18:40', 'mobilise', 'walked in ward', 'TN1')", ipNo)

        Dim html As String = GetPage(SignedInClient(), "FormName=NursingNote&PT_NO=" & ptNo & "&IP_NO=" & ipNo)

        ' Dates print as dd/MM/yyyy and times in 12-hour form, so 18:40 gives 06:40 PM.
        Assert.Contains("<td style='width:10%'>02/05/2024</td>", html)
        Assert.Contains("<td style='width:10%'>03/05/2024</td>", html)
        Assert.Contains("watch pain", html)
        Assert.Contains("walked in ward", html)
        Assert.Contains("<td style='width:10%'>06:40 PM</td>", html)
        Assert.Contains("nurse joy", html)
    End Sub

    <Fact>
    Public Sub HistoryShowsTheSummaryWithItsVitals()
        Dim ptNo As Long = NewPatient("henry history", "M")
        Dim ipNo As String = Admit(ptNo, "I", "2024-05-02 09:30", "B1")
        Sql("INSERT INTO admission_history (ip_no, complaints, ahn_pulse, ahn_sbp, ahn_dbp, ahn_temprature, ahc_diet, ahn_cost, do_code) VALUES (@p0, 'pain in the belly', 88, 120, 80, 37.5, 'nil by mouth', 5000, 'TDR1')", ipNo)

        Dim html As String = GetPage(SignedInClient(), "FormName=History&PT_NO=" & ptNo & "&IP_NO=" & ipNo)

        Assert.Contains("pain in the belly", html)
        ' Pulse, systolic/diastolic and temperature sit in adjacent cells, in that order.
        Assert.Contains("<td>88</td><td>120/80</td><td>37.5</td>", html)
        Assert.Contains("nil by mouth", html)
        ' The cost prints as 'Rs.' plus the amount and '/-'.
        Assert.Contains("Rs.5000/-", html)
    End Sub

    <Fact>
    Public Sub GastroHistoryShowsSectionsVitalsAndBothDiagnoses()
        Dim ptNo As Long = NewPatient("greta gastro", "F")
        Dim ipNo As String = Admit(ptNo, "I", "2024-05-02 09:30", "B1")
        Sql("INSERT INTO admission_history (ip_no, complaints, diagnosis, ahc_vitalsign, ahc_plan, do_code) VALUES (@p0, 'vomiting blood', 'bleeding ulcer likely', 'hourly', 'endoscopy', 'TDR1')", ipNo)
        Sql("INSERT INTO vitals (ip_no, vtd_date, sbp, dbp, pulse, temperature) VALUES (@p0, '2024-05-02 09:40', 100, 60, 112, 36.8)", ipNo)
        AddDiagnoses(ipNo)

        ' Type=G selects the gastro form of the history page.
        Dim html As String = GetPage(SignedInClient(), "FormName=History&Type=G&PT_NO=" & ptNo & "&IP_NO=" & ipNo)

        Assert.Contains("vomiting blood", html)
        ' In this form the vitals come from the vitals table rather than the admission_history
        ' row.
        Assert.Contains("<td>112</td><td>100/60</td><td>36.8</td>", html)
        ' The two diagnoses run together with no separator.
        Assert.Contains("? K37 - unspecified appendicitisK35 - acute appendicitis", html)
        Assert.Contains("bleeding ulcer likely", html)
        Assert.Contains("Vital Sign</span>: <span>hourly</span>", html)
        Assert.Contains("Plan</span>: <span>endoscopy</span>", html)
    End Sub

    <Fact>
    Public Sub InpatientHeaderIsFoundFromThePatientNumberAlone()
        Dim ptNo As Long = NewPatient("paul header", "M")
        Sql("UPDATE patient SET region = 'north', ptc_loadd1 = 'rose & crown lane', ptc_loadd2 = 'east side' WHERE pt_no = @p0", ptNo)
        Admit(ptNo, "I", "2024-05-02 09:30", "B1")

        ' No IP_NO is sent, so the header must be found from PT_NO alone.
        Dim html As String = GetPage(SignedInClient(), "FormName=NursingNote&PT_NO=" & ptNo)

        Assert.Contains("<strong>Paul Header</strong>", html)
        Assert.Contains("<strong>B1</strong>", html)
        Assert.Contains("<strong>north</strong>", html)
        ' Unlike the admission page, the header keeps the address's lower case but still encodes
        ' the ampersand.
        Assert.Contains("<strong>rose &amp; crown lane</strong>", html)
        Assert.Contains("<strong>east side</strong>", html)
    End Sub

End Class
