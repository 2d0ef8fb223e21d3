Namespace Cylaza.Mediware.CAS.Domain
    Public Class PhysicianAssesmentBLL

        Public Function GetPhysicianAssesMaster(ByVal Filter As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
