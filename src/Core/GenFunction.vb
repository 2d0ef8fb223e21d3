Imports System.Globalization
Imports System.IO
Imports System.Web
Imports Cylaza.Mediware.CAS.Domain

Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Stateless helpers: each method works only from its arguments, the hospital table and the
    ''' application's App_Data folder.
    ''' </summary>
    Public Class GenFunction

        ''' <summary>
        ''' Appends one line to ErrorLog.txt: an invariant-culture timestamp, Message, then the
        ''' exception text. Convert.ToString gives an empty string when ex is Nothing.
        ''' File.AppendAllText creates the file but not the App_Data folder.
        ''' </summary>
        Public Sub AddToLogFile(ByVal Message As String, ByVal ex As Exception, ByVal UserCode As String, ByVal FormName As String)
            Dim LogFolder As String = Path.Combine(HttpRuntime.AppDomainAppPath, "App_Data")
            File.AppendAllText(Path.Combine(LogFolder, "ErrorLog.txt"), Date.Now.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & " " & Message & " " & Convert.ToString(ex) & Environment.NewLine)
        End Sub

        ''' <summary>
        ''' Fills the [HospitalName], [HospitalAddress] and [HospitalPhone] placeholders in the
        ''' caller's Html. With no hospital rows, Html is left unchanged.
        ''' </summary>
        Public Sub HospitalInformation(ByRef Html As String, ByVal MhCode As String)
            Dim dtHospital As DataTable = New HospitalBLL().RetrieveAsDt()
            If dtHospital.Rows.Count = 0 Then Exit Sub
            Dim drHospital As DataRow = dtHospital.Rows(0)
            ' Starts from row 0, the lowest mh_code, and keeps scanning without a break. So an
            ' unknown MhCode falls back to that row, and the last matching row wins.
            For Each dr As DataRow In dtHospital.Rows
                If dr("MH_CODE").ToString() = MhCode Then drHospital = dr
            Next
            ' HTML-encoding makes stored text render literally, e.g. "A & B" becomes "A &amp; B".
            Html = Html.Replace("[HospitalName]", HttpUtility.HtmlEncode(drHospital("MHC_DESC").ToString()))
            Html = Html.Replace("[HospitalAddress]", HttpUtility.HtmlEncode(drHospital("MHC_ADDRESS").ToString()))
            Html = Html.Replace("[HospitalPhone]", HttpUtility.HtmlEncode(drHospital("MHC_PHONE").ToString()))
        End Sub

        ''' <summary>
        ''' Nothing and DBNull give an empty string. The invariant culture keeps "/" and ":" in
        ''' Format literal whatever the server culture.
        ''' </summary>
        Public Function GetDateString(ByVal Value As Object, ByVal Format As String) As String
            If Value Is Nothing OrElse IsDBNull(Value) Then Return ""
            Return CDate(Value).ToString(Format, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Result is left untouched for any type other than Date or String. A string that does not
        ''' match Format exactly makes TryParseExact set Result to Date.MinValue.
        ''' </summary>
        Public Sub ConvertToDate(ByVal Value As Object, ByRef Result As Date, ByVal Format As String)
            If TypeOf Value Is Date Then
                Result = CDate(Value)
            ElseIf TypeOf Value Is String Then
                Date.TryParseExact(CStr(Value), Format, CultureInfo.InvariantCulture, DateTimeStyles.None, Result)
            End If
        End Sub

        ''' <summary>
        ''' Matching is on the exact upper-case code, so "m", "" or Nothing all give "Other".
        ''' </summary>
        Public Function GetGender(ByVal GenderCode As String) As String
            Select Case GenderCode
                Case "M"
                    Return "Male"
                Case "F"
                    Return "Female"
                Case "T"
                    Return "Transgender"
                Case Else
                    Return "Other"
            End Select
        End Function

    End Class
End Namespace
