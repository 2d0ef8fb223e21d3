Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' Both properties start as empty strings rather than Nothing.
    ''' </summary>
    Public Class HospitalSettingsDto
        Public Property WebImagePath As String = ""
        Public Property DefaultUnitOfTemp As String = ""
    End Class
End Namespace
