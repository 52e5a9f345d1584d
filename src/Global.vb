' The application class that Global.asax names; ApplicationInstance returns it.
Namespace ASP

    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class

End Namespace
