' Stand-in for the hospital application's sign-in, which is not in this repository.
' It checks nothing: it puts the request's UserCode and HoCode into the session, the two values
' that the real sign-in sets and the page reads, so that a browser or curl can call the page.
Public Class SignIn
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        context.Session("UserCode") = context.Request("UserCode")
        context.Session("HoCode") = context.Request("HoCode")
        context.Response.Write("Signed in.")
    End Sub
End Class
