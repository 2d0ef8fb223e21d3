Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class InfusionTransfusionBLL

        Public Function GetInfusionTransfusionReport(ByVal Dto As InfusionTransfusionDto) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
