Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPConsultBLL

        Public Function EMR_IPAdmitList(ByVal IpNo As String, ByVal Unused1 As String, ByVal Unused2 As String, ByVal PageIndex As Double) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIPConsultation(ByVal OpnKey As Long) As IPConsultDto
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
