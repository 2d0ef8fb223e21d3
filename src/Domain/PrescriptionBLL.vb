Namespace Cylaza.Mediware.CAS.Domain
    Public Class PrescriptionBLL

        Public Function LoadERMedforPR(ByVal PtNo As String, ByVal VisitDate As String, ByVal OpnKey As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
