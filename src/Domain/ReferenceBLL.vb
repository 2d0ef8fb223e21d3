Namespace Cylaza.Mediware.CAS.Domain
    Public Class ReferenceBLL

        Public Function GetPtDocReference(ByVal PtNo As String, ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
