Option Strict On
Option Explicit On


Namespace ASP
Partial Public Class hk_hkajaxrequest_aspx

End Class
End Namespace
