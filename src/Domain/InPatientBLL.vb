Namespace Cylaza.Mediware.CAS.Domain
    Public Class InPatientBLL

        Public Function GetPatientVisitListForPrint(ByVal PatNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT v.vsd_date AS ""VisitDate"", dp.dep_name AS ""DEPARTMENTName"", d.doc_name AS ""DoctorName"" FROM visit v JOIN doctor d ON d.do_code = v.do_code JOIN department dp ON dp.dep_code = v.dep_code WHERE v.pt_no = CAST(@p0 AS bigint) ORDER BY v.vsd_date", PatNo)
        End Function

        Public Function GetPatientAdmissonsListForPrint(ByVal PatNo As String, ByVal IpNo As String) As DataTable
            Return DataAccess.GetDataTable("SELECT a.ip_no AS ""IP_NO"", a.admitdate AS ""AdmissionDate"", a.dischargedate AS ""DischargeDate"", dp.dep_name AS ""DEPARTMENTName"", d.doc_name AS ""DoctorName"" FROM admission a JOIN doctor d ON d.do_code = a.do_code JOIN department dp ON dp.dep_code = a.dep_code WHERE a.pt_no = CAST(@p0 AS bigint) AND (COALESCE(@p1, '') = '' OR a.ip_no = @p1) ORDER BY a.admitdate", PatNo, IpNo)
        End Function

        Public Function GetPatientDataForAdmissionPrint(ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInPatientInfo(ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatientAdmissonsList(ByVal PtNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatient_AdmissionTreatmentSummary(ByVal PtNo As String, ByVal AdmitDate As Date, ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatient_AdmissionTreatmentSummaryGastro(ByVal PtNo As String, ByVal AdmitDate As Date, ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInPatientADDITIONALInfo(ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIPinitialAssessment(ByVal IpNo As String, ByVal AssessmentType As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIPBARDENdates(ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIPBARDENcategoryScore(ByVal IpNo As String, ByVal BrDate As Date, ByVal Shift As String, ByVal Category As String, ByVal FieldName As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIPpainAssessment(ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIPpainMedicines(ByVal PainSlno As Integer, ByVal PainCnt As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetIPBloodSugarDetails(ByVal IpNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
