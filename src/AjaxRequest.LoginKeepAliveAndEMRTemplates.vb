Imports System.Data
Imports System.Web.Services
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.Web.Security


Partial Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

#Region " User Activity Time Out "
    ''' <summary>
    ''' Writes whatever UpdateLastPingTime returns straight into the response. If anything throws,
    ''' it writes False instead, so the caller always receives some text.
    ''' </summary>
    Private Sub KeepLoginActive(ByVal ModuleCode As String, ByVal UserCode As String)
        Dim objUP As New Cylaza.Mediware.CAS.Domain.UserProfileBLL
        Try
            Response.Write(objUP.UpdateLastPingTime(ModuleCode, UserCode))
        Catch ex As Exception
            Response.Write(False)
        End Try
    End Sub
#End Region

#Region "EMR Templates"

    Private Sub GetEMRTemplates(ByVal TemplateType As String, ByVal SearchString As String, ByVal docode As String)
        Dim objBLL As New Cylaza.Mediware.CAS.Domain.EMRItemBLL
        Dim dt As New DataTable
        Dim sSQL As String
        Dim dr As DataRow
        Try
            dt = objBLL.GetTemplates(TemplateType, SearchString, "", docode, False)
            sSQL = ""
            ' Rows are sorted by keyword and then by description. Each row becomes a draggable div
            ' whose data-TemplateSlno attribute carries TMN_SLNO. The bold keyword div is added
            ' only when TMC_KEYWORD is not DBNull, and every value is HTML-encoded before it is
            ' concatenated.
            For Each dr In dt.Select("", "TMC_KEYWORD,TMC_DESC")
                sSQL = sSQL & "<div class='divPickTemplate' draggable='true' data-TemplateSlno='" & HttpUtility.HtmlEncode(Convert.ToString(dr("TMN_SLNO"))) & "' ondragstart='drag(event)'>" & _
                        IIf(IsDBNull(dr("TMC_KEYWORD")), "", "<div class='divKeyword' style='font-weight:bold'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("TMC_KEYWORD"))) & "</div>") & _
                        " <div class='divTemplateData' style='padding-left:10px;'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("TMC_DESC"))) & "</div></div>"
            Next
            ' When no rows matched, the fallback text depends on whether a search string was
            ' supplied. A non-empty search gets the "given criteria" message.
            If Len(SearchString) > 0 Then
                If sSQL = "" Then
                    sSQL = "No templates available with given criteria"
                End If
            Else
                If sSQL = "" Then
                    sSQL = "No templates available"
                End If
            End If

            Response.Write(sSQL)
        Catch ex As Exception
            ' On any failure the client gets this fixed text instead of template markup.
            Response.Write("Error in Loading Templates.")
        End Try
    End Sub

    ''' <summary>
    ''' Because this is a shared web method, it cannot use Response and returns its result as a
    ''' Boolean. A missing dictionary key makes the indexer throw, which the Catch turns into False.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function SaveEMRTemplates(ByVal Data As Dictionary(Of String, String)) As Boolean
        Dim objBLL As New Cylaza.Mediware.CAS.Domain.EMRItemBLL
        Dim sTmpSlno As String
        sTmpSlno = ""
        Try
            ' Len of Nothing is 0, so both a Nothing and an empty TemplateSlno reach SaveTemplate
            ' as "".
            If Len(Data("TemplateSlno")) > 0 Then
                sTmpSlno = Data("TemplateSlno")
            End If
            Return objBLL.SaveTemplate(Data("TemplateType"), Data("Description"), sTmpSlno, Data("KeyWord"))

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Writes DeleteTemplate's result, or False if it throws.
    ''' </summary>
    Private Sub DeleteEMRTemplates(ByVal sTemplateSlno As String)
        Dim objBLL As New Cylaza.Mediware.CAS.Domain.EMRItemBLL
        Try
            Response.Write(objBLL.DeleteTemplate(sTemplateSlno))
        Catch ex As Exception
            Response.Write(False)
        End Try
    End Sub
#End Region

End Class
