' Example only: stands in for the sign-in and the passwords tab of the full program, which fill
' the session before they open the launch page. No part of a deployment; delete this folder freely.
' /example/setsession.aspx?RSL_HostID=1&RSL_PasswordID=1&UserID=..&FirstName=..  copies each query
' value into the session, then opens the launch page.
Public Class example_setsession
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        For Each Key As String In context.Request.QueryString.AllKeys
            context.Session(Key) = context.Request.QueryString(Key)
        Next
        context.Response.Redirect("~/hosts/launchfrompasswordstab.aspx", False)
    End Sub

End Class
