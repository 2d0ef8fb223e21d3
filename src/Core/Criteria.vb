' Declares Criteria in the Core namespace as a class without members.
Namespace Cylaza.Mediware.CAS.Core
    Public Class Criteria
    End Class
End Namespace
