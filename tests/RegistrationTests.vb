''' <summary>
''' Checks the Registration form from CallForms.aspx: one test seeds a patient with an address, two
''' visits in separate departments and an admission, then expects the page to show them formatted;
''' the other asks without signing in and expects the session-expired reply, not the patient.
''' </summary>
Public Class RegistrationTests

    <Fact>
    Public Sub RegistrationShowsThePatientWithVisitsAndAdmission()
        Dim ptNo As Long = NewPatient("mary registration", "F")
        Sql("UPDATE patient SET ptc_pradd1 = 'PO Box 9', ptc_pradd2 = 'Kochi' WHERE pt_no = @p0", ptNo)
        ' NewPatient adds only TD1; the second visit and the admission need TD2.
        Sql("INSERT INTO department VALUES ('TD2', 'test surgery') ON CONFLICT DO NOTHING")
        Sql("INSERT INTO visit (pt_no, vsd_date, do_code, dep_code) VALUES (@p0, '2024-03-05 10:00', 'TDR1', 'TD1'), (@p0, '2024-04-07 11:00', 'TDR1', 'TD2')", ptNo)
        Sql("INSERT INTO admission (ip_no, pt_no, admitdate, do_code, dep_code) VALUES (@p0, @p1, '2024-04-08 09:00', 'TDR1', 'TD2')", "R" & ptNo, ptNo)

        Dim html As String = GetPage(SignedInClient(), "FormName=Registration&PT_NO=" & ptNo)

        Assert.Contains("Mary Registration", html)
        Assert.Contains("Female", html)
        ' Visit dates come back day first: 2024-03-05 shows as 05/03/2024.
        Assert.Contains("<td>05/03/2024</td>", html)
        Assert.Contains("<td>07/04/2024</td>", html)
        Assert.Contains("Test Surgery", html)
        Assert.Contains("> Admission</h2>", html)
        Assert.Contains("R" & ptNo, html)
        ' Address lines appear title-cased and joined by <br />, so 'PO Box 9' reads 'Po Box 9'.
        Assert.Contains("<td>Po Box 9<br />Kochi<br />", html)
    End Sub

    <Fact>
    Public Sub PageWithoutSignInAnswersSessionExpired()
        Dim ptNo As Long = NewPatient("john signedout", "M")
        Dim client As New HttpClient With {.BaseAddress = New Uri(BaseUrl)}

        Dim html As String = GetPage(client, "FormName=Registration&PT_NO=" & ptNo)

        Assert.StartsWith("Session Expired.", html)
        Assert.DoesNotContain("John Signedout", html)
    End Sub

End Class
