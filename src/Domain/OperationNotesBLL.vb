Namespace Cylaza.Mediware.CAS.Domain
    Public Class OperationNotesBLL

        Public Function GetOperationNotes(ByVal PtNo As String, ByVal OtCode As Long, ByVal Unused1 As String, ByVal Unused2 As String, ByVal Unused3 As String, ByVal Unused4 As String, ByVal Unused5 As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOperationNotesSurgeon(ByVal OtNoteCode As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetScrubNurse(ByVal OtNoteCode As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCirculatingNurse(ByVal OtNoteCode As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAnesthesiologists(ByVal OtNoteCode As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetAnaesthesia(ByVal OtNoteCode As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetWoundClosure(ByVal OtNoteCode As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetImplantUsed(ByVal OtNoteCode As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPostOpOrders(ByVal OtNoteCode As Long) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSavedImages(ByVal OtNoteCode As Long, ByVal ImageType As Integer) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNameofProcedure(ByVal PtNo As String, ByVal OtCode As Long, ByVal Unused As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTypeofOperation(ByVal PtNo As String, ByVal OtCode As Long, ByVal Unused As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetOperationDate(ByVal PtNo As String, ByVal DoCode As String, ByVal Unused1 As String, ByVal Unused2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class
End Namespace
