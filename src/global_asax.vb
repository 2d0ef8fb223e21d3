Namespace ASP
    ''' <summary>
    ''' Declares the web application's class, which adds nothing to HttpApplication.
    ''' </summary>
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
