Imports System.IO

Public Class OperationNotesTests

    ''' <summary>
    ''' This climbs four levels up from the test output folder to src; the image test writes files
    ''' under its OTImages folder.
    ''' </summary>
    Private Shared ReadOnly SrcFolder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src")

    ' A note by doctor TDR1 at hospital 01; returns its OTNOTE_CODE.
    Private Shared Function NewNote(ByVal ptNo As Long, ByVal otDate As String, ByVal preOper As String) As Long
        ' The date arrives as text, so it is cast to timestamp. RETURNING gives the new note's
        ' key.
        Return CLng(Sql("INSERT INTO operation_note (pt_no, do_code, onc_mhcode, ot_date, preoper) VALUES (@p0, 'TDR1', '01', CAST(@p1 AS timestamp), @p2) RETURNING otnote_code", ptNo, otDate, preOper))
    End Function

    Private Shared Sub AddSurgeons(ByVal ot As Long)
        ' ON CONFLICT DO NOTHING lets several tests add the same surgeons.
        Sql("INSERT INTO doctor VALUES ('TOS1', 'ann cutter', 'MS', 'TD1'), ('TOS2', 'bob stitch', 'FRCS', 'TD1') ON CONFLICT DO NOTHING")
        Sql("INSERT INTO operation_surgeon (otnote_code, do_code, surgasst) VALUES (@p0, 'TOS1', 2), (@p0, 'TOS2', 2)", ot)
    End Sub

    <Fact>
    Public Sub GeneralNoteShowsSurgeonsImplantAndImageInOpAndIpMode()
        Dim ptNo As Long = NewPatient("olga operated", "F")
        Dim ot As Long = NewNote(ptNo, "2024-05-06 08:30", "gall stones")
        AddSurgeons(ot)
        Sql("UPDATE operation_note SET remarks = 'drain out if output < 50 ml' WHERE otnote_code = @p0", ot)
        Sql("INSERT INTO operation_implant (otnote_code, implant_desc, sizes, totalno) VALUES (@p0, 'titanium clip', '5 mm', 3)", ot)
        Sql("INSERT INTO operation_image (otnote_code, phy_desc, filename) VALUES (@p0, 'laparoscopy', 'view1.png')", ot)
        ' The IP view is expected to show this admission's bed, BED- plus PT_NO.
        Admit(ptNo, "O", "2024-05-05 09:00", "BED-" & ptNo)
        Dim image As Byte() = File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "OperationImage.png"))
        ' The file goes to OTImages/<PT_NO>/<phy_desc>/<filename>, matching the operation_image
        ' row above.
        Dim patientFolder As String = Path.Combine(SrcFolder, "OTImages", ptNo.ToString())
        Directory.CreateDirectory(Path.Combine(patientFolder, "laparoscopy"))
        File.WriteAllBytes(Path.Combine(patientFolder, "laparoscopy", "view1.png"), image)
        ' The current value is saved so the Finally block can restore the shared setting.
        Dim oldPath As Object = Sql("SELECT webimagepath FROM hospital_settings")
        ' With webimagepath set to the site's OTImages folder, the page is expected to embed
        ' exactly the bytes written above.
        Sql("UPDATE hospital_settings SET webimagepath = @p0", BaseUrl & "OTImages")
        Try
            Dim client As HttpClient = SignedInClient()
            Dim op As String = GetPage(client, "FormName=OperationNotes&mode=OP&PT_NO=" & ptNo & "&OT_CODE=" & ot)
            Dim ip As String = GetPage(client, "FormName=OperationNotes&mode=IP&PT_NO=" & ptNo & "&OT_CODE=" & ot & "&IP_NO=O" & ptNo)

            Assert.Contains("Olga Operated", op)
            Assert.Contains("06/05/2024", op)
            ' Each surgeon prints as 'Dr.' plus name, two spaces, then degree; surgeons are joined
            ' by ', '.
            Assert.Contains("Dr.ann cutter  MS, Dr.bob stitch  FRCS", op)
            Assert.Contains("<td class='TableData'>titanium clip</td>", op)
            ' The image is inlined as a base64 data URI, so the page's bytes must equal the file's
            ' bytes.
            Assert.Contains("<img src='data:image/png;base64, " & Convert.ToBase64String(image) & "' />", op)
            Assert.Contains("Prepared By : test doctor MD", op)
            Assert.Contains("BED-" & ptNo, ip)
            Assert.Contains("gall stones", ip)
            ' Remarks are HTML-encoded, so < becomes &lt;.
            Assert.Contains("drain out if output &lt; 50 ml", ip)
        Finally
            Sql("UPDATE hospital_settings SET webimagepath = @p0", oldPath)
            ' Deleting the patient's folder in Finally removes the test image from src even when
            ' an assertion fails.
            Directory.Delete(patientFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub GiNoteShowsProceduresAndTypeOfOperation()
        Dim ptNo As Long = NewPatient("gita gastro", "F")
        Sql("UPDATE patient SET ptc_loadd1 = 'lo line one', ptc_loadd2 = 'lo line two' WHERE pt_no = @p0", ptNo)
        Dim ot As Long = NewNote(ptNo, "2024-06-07 10:00", "reflux disease")
        Sql("UPDATE operation_note SET remarks = 'recheck if BP < 90' WHERE otnote_code = @p0", ot)
        Sql("INSERT INTO operation_procedure (otnote_code, procedurename) VALUES (@p0, 'fundoplication'), (@p0, 'hiatus repair')", ot)
        Sql("INSERT INTO operation_type (otnote_code, operationtype) VALUES (@p0, 'elective')", ot)

        ' PageFor=GI selects the GI layout of the note.
        Dim html As String = GetPage(SignedInClient(), "FormName=OperationNotes&PageFor=GI&mode=OP&PT_NO=" & ptNo & "&OT_CODE=" & ot)

        Assert.Contains("Gita Gastro", html)
        Assert.Contains("<strong>lo line two</strong>", html)
        Assert.Contains("reflux disease", html)
        Assert.Contains("recheck if BP &lt; 90", html)
        ' Procedures are joined with a bare comma.
        Assert.Contains("fundoplication,hiatus repair", html)
        Assert.Contains("Type of Operation</span> : elective", html)
    End Sub

    <Fact>
    Public Sub WithoutOtCodeTheNewestNoteIsShown()
        Dim ptNo As Long = NewPatient("nina twice", "F")
        NewNote(ptNo, "2024-01-10 09:00", "old hernia")
        ' Only the newer note gets surgeons, so seeing them shows which note was chosen.
        AddSurgeons(NewNote(ptNo, "2024-02-20 09:00", "new appendix"))

        ' No OT_CODE is sent, so the note with the latest ot_date is expected.
        Dim html As String = GetPage(SignedInClient(), "FormName=OperationNotes&PT_NO=" & ptNo)

        Assert.Contains("20/02/2024", html)
        Assert.Contains("new appendix", html)
        Assert.Contains("Dr.ann cutter  MS", html)
        Assert.DoesNotContain("old hernia", html)
    End Sub

    <Fact>
    Public Sub PtNoThatIsAPathShowsTheNoteWithoutImages()
        Dim ptNo As Long = NewPatient("paul path", "M")
        Dim ot As Long = NewNote(ptNo, "2024-07-08 11:00", "knee tear")
        Sql("INSERT INTO operation_image (otnote_code, phy_desc, filename) VALUES (@p0, 'arthroscopy', 'knee.png')", ot)

        ' PT_NO is the escaped text ../x. The note is still found by OT_CODE, but no image tag may
        ' be output.
        Dim html As String = GetPage(SignedInClient(), "FormName=OperationNotes&PT_NO=" & Uri.EscapeDataString("../x") & "&OT_CODE=" & ot)

        Assert.Contains("knee tear", html)
        Assert.DoesNotContain("<img src='", html)
    End Sub

    <Fact>
    Public Sub OperationDateListShowsBothOperations()
        Dim ptNo As Long = NewPatient("otto dates", "M")
        Dim older As Long = NewNote(ptNo, "2024-03-01 09:00", "first")
        Dim newer As Long = NewNote(ptNo, "2024-04-02 09:00", "second")

        ' With CallFrom=CR and no FormName, the page lists the patient's operation dates for the
        ' given doctor.
        Dim html As String = GetPage(SignedInClient(), "CallFrom=CR&pt_no=" & ptNo & "&Docode=TDR1")

        ' The list item carrying the patient number is marked MenuActive.
        Assert.Contains("<li class='MenuActive'  data-pt_no=""" & ptNo & """", html)
        ' Each date item carries its note key and hospital code 01, with dates printed as
        ' dd/MM/yyyy.
        Assert.Contains("data-ot_code=""" & newer & """ data-MHcode=""01""><span class='DClass'>02/04/2024</span>", html)
        Assert.Contains("data-ot_code=""" & older & """ data-MHcode=""01""><span class='DClass'>01/03/2024</span>", html)
        Assert.Contains("<span class='DDClass'>Dr. test doctor</span><span class='DDClass'>  (General Hospital)</span>", html)
    End Sub

End Class
