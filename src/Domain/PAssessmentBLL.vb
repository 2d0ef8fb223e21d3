Namespace Cylaza.Mediware.CAS.Domain
    Public Class PAssessmentBLL

        Public Function GetPatientType(ByVal PtCode As String) As String
            Dim dt As DataTable = DataAccess.GetDataTable("SELECT ptc_desc FROM patient_type WHERE ptcode = @p0", PtCode)
            ' A code with no matching row gives an empty string instead of an error, and when
            ' several rows match only the first description is used.
            If dt.Rows.Count = 0 Then Return ""
            Return dt.Rows(0)("ptc_desc").ToString()
        End Function

    End Class
End Namespace
