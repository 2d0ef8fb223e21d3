Namespace Cylaza.Mediware.CAS.Domain
    Public Class OpConsultBLL

        Public Function GetOpVisits(ByVal PtNo As String, ByVal Unused1 As String, ByVal Unused2 As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
