Namespace Cylaza.Mediware.CAS.Domain
    Public Class IPNursingNotesBLL

        Public Function GetNursingNotes(ByVal IpNo As String, ByVal FromDate As Date, ByVal Mode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
