Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPPrescriptionBLL

        Public Function LoadMultiDosage(ByVal OpnKey As Long, ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
