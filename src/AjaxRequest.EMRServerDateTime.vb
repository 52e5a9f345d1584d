' Builds an HTML fragment of two spans holding the server's current date and time, and writes it
' to the response.
#Region "Imports"

Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Script.Serialization

Imports DatamateFx40.Mediware.Security


#End Region


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "EMR to handle the Ajax Requests"

    Private Sub EMR_GetDateTime()

        Dim bDate = ""

        ' The invariant culture keeps day and month names in English whatever the server's culture
        ' is. The result looks like "07 Tuesday, Mar 2023".
        bDate = "<span id='spnServerDate' class='ServerDate'>" & _
                                    System.DateTime.Today.ToString("dd dddd, MMM yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</span>"

        ' The time uses a 12-hour clock with an AM or PM marker.
        bDate = bDate & "<span id='spnServerTime' class='ServerTime'>" & _
                                    System.DateTime.Now.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span> "

        Response.Write(bDate)

    End Sub

#End Region

End Class
