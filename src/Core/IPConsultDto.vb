Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Both properties start as empty strings and are filled by GetIPConsultation.
    ''' </summary>
    Public Class IPConsultDto
        Public Property IPOthrInvestigation As String = ""
        Public Property IPOthrAdvice As String = ""
    End Class
End Namespace
