Namespace Cylaza.Mediware.CAS.Domain
    Public Class DoctorBLL

        ''' <summary>
        ''' Filter is appended verbatim after WHERE, so it must be a complete SQL condition on alias
        ''' A. An empty Filter makes the query fail.
        ''' </summary>
        Public Function GetDatatable(ByVal Filter As String, ByVal Unused1 As String, ByVal Unused2 As String, ByVal Unused3 As String) As DataTable
            Return DataAccess.GetDataTable("SELECT A.* FROM doctor A WHERE " & Filter)
        End Function

    End Class
End Namespace
