' The application class that ApplicationInstance casts to: the class that ASP.NET compiles a
' Global.asax into has this name, so a Global.asax can't name it here (the two would clash) and
' the application runs as a plain HttpApplication. Nothing calls ApplicationInstance.
Namespace ASP

    Public Class global_asax
        Inherits System.Web.HttpApplication
    End Class

End Namespace
