Namespace Cylaza.Mediware.CAS.Domain
    Public Class PhysicianAssesmentBLL

        Public Function GetPhysicianAssesMaster(ByVal Filter As String) As DataTable
            ' The double-quoted aliases fix the upper-case column names that callers read from the
            ' DataTable. Filter follows WHERE unchanged and must be a complete condition written
            ' against the alias PM.
            Return DataAccess.GetDataTable("SELECT PM.erc_examtime AS ""ERC_EXAMTIME"", PM.erc_othcadrisk AS ""ERC_OTHCADRISK"", PM.erc_labother AS ""ERC_LABOTHER"", PM.erc_ecg AS ""ERC_ECG"", PM.erc_ecginterpretation AS ""ERC_ECGINTERPRETATION"", PM.erc_xray AS ""ERC_XRAY"", PM.erc_xrayinterpretation AS ""ERC_XRAYINTERPRETATION"" FROM er_physician_assessment PM WHERE " & Filter)
        End Function

    End Class
End Namespace
