Namespace ASP
    ' The application class that the designer file's ApplicationInstance names; no Global.asax is needed.
    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class
End Namespace
