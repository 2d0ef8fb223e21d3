Namespace Cylaza.Mediware.CAS.Domain
    Public Class UserProfileBLL

        Public Function GetDatatable(ByVal Filter As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
