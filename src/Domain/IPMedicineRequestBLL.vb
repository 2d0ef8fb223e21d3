Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPMedicineRequestBLL

        Public Function GetMedicineRequest(ByVal OpnKey As Long, ByVal Unused As String, ByVal Flag As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetMedicineRequestDisplay(ByVal OpnKey As Long, ByVal Unused As String, ByVal Flag As Boolean) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
