' Stand-in for the product's log-in, which is not part of this code: it keeps the UserCode it is given
' in Session("UserCode"), as the log-in does, so that the housekeeping page answers. It checks no password.
Public Class SignIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim userCode As String = context.Request("UserCode")
        If String.IsNullOrEmpty(userCode) Then
            context.Response.Write("No UserCode.")
        Else
            context.Session("UserCode") = userCode
            context.Response.Write("Signed in as " & HttpUtility.HtmlEncode(userCode) & ".")
        End If
    End Sub
End Class
