Namespace Cylaza.Mediware.CAS.Core
    ''' <summary>
    ''' The nested enum has a single member, All, whose value is zero.
    ''' </summary>
    Public Class InvestigationDto
        Public Enum InvestigationType
            All
        End Enum
    End Class
End Namespace
