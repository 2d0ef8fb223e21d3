Namespace Cylaza.Mediware.CAS.Domain
    Public Class HospitalBLL

        ''' <summary>
        ''' Rows are sorted by mh_code, so HospitalInformation's fallback to row 0 uses the lowest
        ''' code.
        ''' </summary>
        Public Function RetrieveAsDt() As DataTable
            Return DataAccess.GetDataTable("SELECT mh_code AS ""MH_CODE"", mhc_desc AS ""MHC_DESC"", mhc_address AS ""MHC_ADDRESS"", mhc_phone AS ""MHC_PHONE"" FROM hospital ORDER BY mh_code")
        End Function

    End Class
End Namespace
