' Page class for the HK Ajax request page: the constructor records its file dependencies once per
' process, FrameworkInitialize registers them and turns on request validation, and a factory
' builds new instances.
Namespace ASP
Partial Public Class hk_hkajaxrequest_aspx
    Inherits HKAjaxRequest
    Implements System.Web.SessionState.IRequiresSessionState

    Private Shared __initialized As Boolean
    Private Shared __fileDependencies As Object

    <DebuggerNonUserCode()>
    Public Sub New()
        Me.AppRelativeVirtualPath = "~/HK/HKAjaxRequest.aspx"
        ' The shared flag means only the first instance builds the dependency list, and later
        ' instances reuse the stored result.
        If Not __initialized Then
            Dim dependencies(1) As String
            dependencies(0) = "~/HK/HKAjaxRequest.aspx"
            dependencies(1) = "~/HK/HKAjaxRequest.aspx.vb"
            __fileDependencies = GetWrappedFileDependencies(dependencies)
            __initialized = True
        End If
    End Sub

    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            ' Returning False stops the page from wiring Page_ event handlers by their names.
            Return False
        End Get
    End Property

    <DebuggerNonUserCode()>
    Private Sub __BuildControlTree(ByVal __ctrl As hk_hkajaxrequest_aspx)
        InitializeCulture()
    End Sub

    <DebuggerNonUserCode()>
    Protected Overrides Sub FrameworkInitialize()
        MyBase.FrameworkInitialize()
        __BuildControlTree(Me)
        AddWrappedFileDependencies(__fileDependencies)
        ' ValidateInput makes later reads of form, query string and cookie values check for
        ' potentially dangerous input.
        Request.ValidateInput()
    End Sub

    <DebuggerNonUserCode()>
    Public Overrides Function GetTypeHashCode() As Integer
        Return 5381
    End Function

    <DebuggerNonUserCode()>
    Public Overrides Sub ProcessRequest(ByVal context As System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace

Namespace __ASP
Friend Class FastObjectFactory_app_web_hkajaxrequest_aspx_482bd584

    Private Sub New()
    End Sub

    Public Shared Function Create_ASP_hk_hkajaxrequest_aspx() As Object
        ' Each call returns a new page instance.
        Return New Global.ASP.hk_hkajaxrequest_aspx()
    End Function

End Class
End Namespace
