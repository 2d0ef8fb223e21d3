Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' IP_NO is Nothing until set; GetInfusionTransfusionReport binds it as DBNull, which matches
    ''' no rows.
    ''' </summary>
    Public Class InfusionTransfusionDto
        Public Property IP_NO As String
    End Class
End Namespace
