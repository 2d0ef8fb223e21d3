' Stand-in for the larger program's sign-in: SignIn.axd?UserCode=X puts X into Session("UserCode"),
' which the page checks; without a UserCode it sets nothing.
Imports System.Web
Imports System.Web.SessionState

Public Class SignIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        If Not String.IsNullOrEmpty(context.Request("UserCode")) Then
            context.Session("UserCode") = context.Request("UserCode")
        End If
    End Sub
End Class
