' Stand-in for the hospital system's sign-in, which can't be had here. It signs the session in
' as the user that the request names and sets the session values that a sign-in sets:
' /stubs/SignIn.aspx?UserCode=U1&UserName=admin&UserRealName=Admin&HoCode=H1&DoCode=D1&DocName=Dr+A
' Without UserCode it signs the session out.
Namespace Stubs

    Public Class SignIn
        Inherits System.Web.UI.Page

        Private Shared ReadOnly Keys() As String = {"UserCode", "UserName", "UserRealName", "HoCode", "DoCode", "DocName"}

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If String.IsNullOrEmpty(Request("UserCode")) Then
                Session.Clear()
                Response.Write("Signed out.")
                Return
            End If
            For Each key As String In Keys
                Session(key) = If(Request(key), "")
            Next
            Response.Write("Signed in as " & HttpUtility.HtmlEncode(Request("UserCode")) & ".")
        End Sub

    End Class

End Namespace
