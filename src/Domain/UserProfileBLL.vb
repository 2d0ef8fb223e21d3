Namespace Cylaza.Mediware.CAS.Domain
    Public Class UserProfileBLL

        Public Function GetDatatable(ByVal Filter As String) As DataTable
            ' Filter follows WHERE as given and must be a complete condition on the users alias A.
            Return DataAccess.GetDataTable("SELECT A.usershortname AS ""UserShortName"" FROM users A WHERE " & Filter)
        End Function

    End Class
End Namespace
