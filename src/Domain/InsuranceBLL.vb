' Declares InsuranceBLL in the Domain namespace as a class without members.
Namespace Cylaza.Mediware.CAS.Domain
    Public Class InsuranceBLL
    End Class
End Namespace
