'// Stand-in for the larger program's sign-in: signin.axd?GUID=...&ReturnUrl=... signs that agent in, then goes on to ReturnUrl.

Public Class SignIn
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean = True Implements IHttpHandler.IsReusable

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim vars As New SessionVars
        vars.agent.GUID = context.Request("GUID")
        context.Session("SessionVariables") = vars
        context.Response.Redirect(context.Request("ReturnUrl"))
    End Sub
End Class
