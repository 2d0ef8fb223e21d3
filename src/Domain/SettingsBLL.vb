Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain
    Public Class SettingsBLL

        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim objSettings As New HospitalSettingsDto
            Dim dt As DataTable = DataAccess.GetDataTable("SELECT webimagepath, defaultunitoftemp FROM hospital_settings")
            ' With no settings row, the returned object keeps its default field values instead of
            ' being Nothing. When there are several rows, only the first is read.
            If dt.Rows.Count > 0 Then
                objSettings.WebImagePath = dt.Rows(0)("webimagepath").ToString()
                objSettings.DefaultUnitOfTemp = dt.Rows(0)("defaultunitoftemp").ToString()
            End If
            Return objSettings
        End Function

    End Class
End Namespace
