Imports System.IO
Imports System.Net
Imports System.Xml.Linq
Imports Npgsql

' The tests share one site and its settings row: they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Reaches the started site over HTTP and puts the tests' own rows into its database.
Module Site
    Public Const BaseUrl As String = "http://127.0.0.1:8080/"

    Public Function SignedInClient() As HttpClient
        Dim client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
        client.BaseAddress = New Uri(BaseUrl)
        client.GetStringAsync("SignIn.axd?UserCode=TEST").Wait()
        Return client
    End Function

    Public Function GetPage(ByVal client As HttpClient, ByVal query As String) As String
        Return client.GetStringAsync("PR/CallForms.aspx?" & query).Result
    End Function

    ' Runs SQL with the values bound as @p0, @p1, ... and returns the first column of the first row.
    Public Function Sql(ByVal text As String, ByVal ParamArray values() As Object) As Object
        Dim config As XDocument = XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "src", "Web.config"))
        Dim connectionString As String = config.Descendants("add").First(Function(e) e.Attribute("name").Value = "CAS").Attribute("connectionString").Value
        Using con As New NpgsqlConnection(connectionString)
            con.Open()
            Using cmd As New NpgsqlCommand(text, con)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("p" & i, values(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ' A new patient with the given name and sex; returns its PT_NO.
    Public Function NewPatient(ByVal name As String, ByVal sex As String) As Long
        Sql("INSERT INTO department VALUES ('TD1', 'test medicine') ON CONFLICT DO NOTHING")
        Sql("INSERT INTO doctor VALUES ('TDR1', 'test doctor', 'MD', 'TD1') ON CONFLICT DO NOTHING")
        Return CLng(Sql("INSERT INTO patient (ptc_ptname, ptc_sex, ptn_yearage) VALUES (@p0, @p1, 40) RETURNING pt_no", name, sex))
    End Function

    ' Admits the patient under the test doctor; returns the IP_NO, the prefix and the PT_NO.
    Public Function Admit(ByVal ptNo As Long, ByVal prefix As String, ByVal admitDate As String, Optional ByVal bedNo As String = Nothing) As String
        Sql("INSERT INTO admission (ip_no, pt_no, admitdate, do_code, dep_code, bdc_no) VALUES (@p0, @p1, CAST(@p2 AS timestamp), 'TDR1', 'TD1', @p3)", prefix & ptNo, ptNo, admitDate, If(bedNo, CObj(DBNull.Value)))
        Return prefix & ptNo
    End Function
End Module
