Namespace Cylaza.Mediware.CAS.Domain
    Public Class EMRIPDynamicPageGenerationBLL

        ''' <summary>
        ''' Returns every admission_setting row. Its asn_ednslno values order the rows of
        ''' GetPatient_AdmissionTreatmentSummaryGastro.
        ''' </summary>
        Public Function GetAdmnSettings() As DataTable
            Return DataAccess.GetDataTable("SELECT asc_desc AS ""ASC_DESC"", asn_ednslno AS ""ASN_EDNSLNO"" FROM admission_setting")
        End Function

    End Class
End Namespace
