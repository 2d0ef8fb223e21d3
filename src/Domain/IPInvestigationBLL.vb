Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPInvestigationBLL

        Public Function LoadInvestigations(ByVal OpnKey As Long, ByVal InvType As InvestigationDto.InvestigationType, ByVal Unused1 As Object, ByVal Unused2 As Object, ByVal Unused3 As Object, ByVal DoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadInvestigationsDisplay(ByVal OpnKey As Long, ByVal InvType As InvestigationDto.InvestigationType, ByVal Unused1 As Object, ByVal Unused2 As Object, ByVal Unused3 As Object, ByVal DoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
