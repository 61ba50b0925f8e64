''' <summary>
''' Stand-in for the hospital system's sign-in, which is not part of this code. One request,
''' /SignIn.axd?UserCode=…&amp;UserName=…&amp;HoCode=…&amp;OPDcode=…, stores those four values in
''' the session, where the handlers read them. No password check, nothing else.
''' </summary>
Public Class SignInHandler
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        For Each key As String In {"UserCode", "UserName", "HoCode", "OPDcode"}
            context.Session(key) = context.Request(key)
        Next
        context.Response.Write("signed in")
    End Sub
End Class
