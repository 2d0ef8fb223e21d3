Namespace Cylaza.Mediware.CAS.Domain
    Public Class EMRIPDynamicPageGenerationBLL

        Public Function GetAdmnSettings() As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
