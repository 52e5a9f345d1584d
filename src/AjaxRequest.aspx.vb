' A page class that keeps session state and exposes the current context's profile and application
' object, each cast to a specific type.
Imports System.Data.SqlClient

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Public Sub New()
    End Sub

    Protected Overloads ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Overloads ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            ' CType throws an InvalidCastException if the application instance is not the site's
            ' global_asax type.
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

End Class
