Imports System.Web
Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Web.Services.WebService
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.Security
Imports System.Data
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Web.UI
Imports System.Web.UI.ScriptManager
Imports System.Reflection
Imports System.IO
Imports System.Text
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.Hosting.HostingEnvironment

Partial Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Nurse Stations
    ''' </summary>
    Private Sub NS_GetPharmacy(ByVal sWord As String, Optional ByVal PharmCode As String = "")
        ' Lists pharmacies matching sWord as a clickable list, tagging the one whose PH_CODE
        ' equals PharmCode with a "D" badge. An empty result writes an empty string with no list
        ' element.
        Dim objMedRefundReqBLL As New NSMedRefundReqBLL
        Dim DtbPharmacy As New DataTable
        Dim SBpharmacy As New System.Text.StringBuilder()
        Dim sHTML As String = ""
        Try
            ' The second argument is passed as an empty string, so PharmCode only affects which
            ' row gets the badge, not which rows are returned.
            DtbPharmacy = objMedRefundReqBLL.GetPharmacy(sWord, "")
            If DtbPharmacy.Rows.Count > 0 Then
                SBpharmacy.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In DtbPharmacy.Rows
                ' When PH_CODE is null, sHTML stays empty and the row gets neither the badge nor
                ' the placeholder span.
                If Not IsDBNull(dr("PH_CODE")) Then
                    If dr("PH_CODE").ToString() = PharmCode Then
                        sHTML = sHTML & "<span class='Legend LGShadow Priority' title='Default Refund Pharmacy'  style='float:right;background-color:rgba(179,15,15,0.95);color:white;width:10px;height:5px;font-size:8px;font-weight:bold;padding:2px;padding-bottom:4px;border-radius:3px;padding-top:1px;margin-top:1px;'>D</span>"
                    Else
                        sHTML = sHTML & "<span></span>"
                    End If
                End If
                ' Each value is JavaScript-encoded first and then attribute-encoded, because it
                ' sits inside a quoted string in an onclick attribute. The name and the search
                ' word are both HTML-encoded before highlighting, so the match is made on the
                ' encoded text.
                SBpharmacy.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertPharmacy('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("PHC_NAME").ToString())) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("PH_CODE").ToString())) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("ou_code").ToString())) & "');"">" & sHTML & "" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("PHC_NAME").ToString()), HttpUtility.HtmlEncode(sWord)) & "</a></li>")
                ' sHTML holds only the current row's badge, so it must be cleared here or the
                ' badge would carry over to later rows.
                sHTML = ""
            Next
            If DtbPharmacy.Rows.Count > 0 Then
                SBpharmacy.AppendLine("</Ul>")
            End If

            Response.Write(SBpharmacy.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    Private Sub NS_GetMedItemwiseBill(ByVal _ipno As String, ByVal itcode As String, Optional ByVal PharmOuCode As String = "", Optional ByVal DefaultPharmOuCode As String = "")
        Dim objMedRefundReqBLL As New NSMedRefundReqBLL
        Dim objNSParamsDto As New NurseStationDto
        Dim objNSParamsBll As New NurseStationBLL
        Dim DtbMedItmBill As New DataTable
        Dim SBMedItmBill As New System.Text.StringBuilder()
        Dim Objgen As New GenFunction
        Dim i As Integer

        Dim sHTML As String = ""

        Try
            ' Short patient numbers are zero-padded to ten digits, for example "1234" becomes
            ' "0000001234". Val keeps only the leading numeric part, and values of ten characters
            ' or more are left unchanged.
            If Len(_ipno) < 10 Then
                _ipno = Val(_ipno).ToString().PadLeft(10, "0"c)
            End If
            ' Nurse parameters are read for the outlet held in the session. Their DefaultPharmacy
            ' flag decides below which rows get an Add button.
            objNSParamsDto = objNSParamsBll.GetNurseParam(Session("OutletCode"))
            DtbMedItmBill = objMedRefundReqBLL.GetItemWiseDetl(_ipno, itcode)
            ' With no bill rows, sHTML stays empty and an empty response is written.
            If DtbMedItmBill.Rows.Count > 0 Then


                sHTML = "<table id='tblMedItbil' class='CommonTable dataTable' width='100%'>"
                sHTML = sHTML & "<thead><tr><th style='white-space:initial'>Sl#</th><th style='white-space:initial'>Bill No</th>"
                sHTML = sHTML & "<th style='white-space:initial'>Billed Date</th><th style=''>Bill Type</th>"
                sHTML = sHTML & "<th style='white-space:initial'>Batch</th><th style='white-space:initial'>Expiry Date</th>"
                sHTML = sHTML & "<th style='white-space:initial'>Pharmacy</th><th style='white-space:initial'>Add</th>"

                sHTML = sHTML & " </tr></thead>"
                sHTML = sHTML & " <tbody>"
                ' i counts from 1 and supplies the Sl# column.
                For Each dr As Object In DtbMedItmBill.Rows
                    i = i + 1
                    sHTML = sHTML & "<tr><td style='white-space:initial'>" & i & "</td>"
                    sHTML = sHTML & "<td style='white-space:initial'>" & dr("bm_no") & "</td>"
                    sHTML = sHTML & "<td style='white-space:initial'>" & Objgen.GetDateString(dr("bmd_date"), "dd/MM/yyyy hh:mm:ss tt") & "</td>"
                    sHTML = sHTML & "<td style='white-space:initial'>" & dr("Billtype") & "</td>"
                    sHTML = sHTML & "<td style='white-space:initial'>" & dr("itc_batchno") & "</td>"
                    sHTML = sHTML & "<td style='white-space:initial'>" & Objgen.GetDateString(dr("itd_expdate"), "dd/MM/yyyy") & "</td>"
                    sHTML = sHTML & "<td style='white-space:initial'>" & dr("phc_name") & "</td>"

                    ' When the flag is set, every row is addable if the default pharmacy is the
                    ' selected one. Otherwise only rows whose OU_CODE equals PharmOuCode are
                    ' addable, and the rest get a clsNoData cell. When the flag is off, every row
                    ' gets the button.
                    If objNSParamsDto.DefaultPharmacy Then
                        If DefaultPharmOuCode = PharmOuCode Then
                            sHTML = sHTML & "<td style='white-space:initial'><input type='image' id='btnIadd'  title='Add Item' src='../Img/OK.png' class='NewButton' style='padding:2px;margin-top:0px' /> "
                        Else
                            If Not IsDBNull(dr("OU_CODE").ToString()) Then
                                If dr("OU_CODE").ToString() = PharmOuCode = True Then
                                    sHTML = sHTML & "<td style='white-space:initial'><input type='image' id='btnIadd'  title='Add Item' src='../Img/OK.png' class='NewButton' style='padding:2px;margin-top:0px' /> "
                                Else
                                    sHTML = sHTML & "<td class='clsNoData'></td> "
                                End If
                            End If
                        End If

                    Else
                        sHTML = sHTML & "<td style='white-space:initial'><input type='image' id='btnIadd'  title='Add Item' src='../Img/OK.png' class='NewButton' style='padding:2px;margin-top:3px' /> "
                    End If


                    ' These hidden inputs carry the bill serial, item code, payment type and
                    ' description, so the client can read them from the row whose Add button was
                    ' clicked. Each value is attribute-encoded for the double-quoted value.
                    sHTML = sHTML & "<input type='hidden' id='hdnIbmcslno' value=""" & HttpUtility.HtmlAttributeEncode(dr("bmc_slno").ToString()) & """ /> "
                    sHTML = sHTML & "<input type='hidden' id='hdnIitcode' value=""" & HttpUtility.HtmlAttributeEncode(dr("it_code").ToString()) & """ /> "
                    sHTML = sHTML & "<input type='hidden' id='hdnIpattype' value=""" & HttpUtility.HtmlAttributeEncode(dr("bmc_cacr").ToString()) & """ /> "
                    sHTML = sHTML & "<input type='hidden' id='hdnitdesc' value=""" & HttpUtility.HtmlAttributeEncode(dr("itc_Desc").ToString()) & """ /> </td></tr>"
                Next
                sHTML = sHTML & "</tbody>"
                sHTML = sHTML & "</table>"

            End If


            Response.Write(sHTML.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes checklist pages matching sWord as links, highlighting each search word in red, or a
    ''' single "No Data Found" item when nothing matches.
    ''' </summary>
    Private Sub EMR_GetCheckListMastPage(ByVal sWord As String)
        Dim dtb As New DataTable
        Dim PageSB As New System.Text.StringBuilder
        Dim PageName As String = ""
        Dim docBll As New DoctorBLL
        Try
            Dim words As String()
            Dim iCtr As Integer
            Dim CheckListMastBLL As MandatoryPageParameterSettingBLL
            CheckListMastBLL = New MandatoryPageParameterSettingBLL()
            dtb = CType(CheckListMastBLL.GetCheckListMastList(sWord), DataTable)
            If dtb.Rows.Count > 0 Then
                PageSB.AppendLine("<Ul>")

                For Each dr As DataRow In dtb.Rows
                    ' Splitting on single spaces yields empty entries for repeated spaces, and the
                    ' length check below skips those.
                    words = sWord.Split(" "c)
                    ' The name is HTML-encoded before highlighting, so it can no longer contain
                    ' raw angle brackets, and any "<<" or ">>" left afterwards can only come from
                    ' the markers.
                    PageName = HttpUtility.HtmlEncode(dr("CkLstPageName").ToString())
                    'Highlight Search Key'
                    For iCtr = 0 To words.Count - 1
                        If words(iCtr).Length > 0 Then
                            ' Matches are wrapped in "<<" and ">>" markers rather than real span
                            ' tags. Inserting tags directly would let a later word, such as "span"
                            ' or "color", match inside markup added for an earlier word.
                            PageName = GenFunction.HighlightWord(PageName, HttpUtility.HtmlEncode(words(iCtr)), "<<{0}>>")
                        End If
                    Next

                    ' Markers are turned into red spans only after every word has been processed.
                    PageName = PageName.Replace("<<", "<span style='color:red'>")
                    PageName = PageName.Replace(">>", "</span>")
                    ' When the request carries ctrlId, it is passed as a third argument so the
                    ' client knows which control to fill.
                    If Request("ctrlId") <> "" Then
                        PageSB.AppendLine("<li><a href=""javascript:InsertCheckListMast('" & ScriptUrlArg(dr("CkLstPageName").ToString().Trim()) & "','" & ScriptUrlArg(dr("CkCode").ToString().Trim()) & "','" & ScriptUrlArg(Request("ctrlId").ToString().Trim()) & "');"">" & PageName & "</a></li>")
                    Else
                        PageSB.AppendLine("<li><a href=""javascript:InsertCheckListMast('" & ScriptUrlArg(dr("CkLstPageName").ToString().Trim()) & "','" & ScriptUrlArg(dr("CkCode").ToString().Trim()) & "');"">" & PageName & "</a></li>")
                    End If

                Next
                PageSB.AppendLine("</Ul>")

            Else
                PageSB.AppendLine("<Ul>")
                PageSB.AppendLine("<li><a><span style='color:red'>" & "No Data Found" & "</span></a></li>")
                PageSB.AppendLine("</Ul>")
            End If
            Response.Write(PageSB.ToString())

        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        Finally
            ' Runs on success and after a logged exception alike.
            dtb.Dispose()
        End Try
    End Sub

    Private Shared Function ScriptUrlArg(ByVal value As String) As String
        ' The value ends up inside a javascript: href. The browser percent-decodes that URL before
        ' running the script, so the JavaScript-escaped text is percent-escaped again to survive
        ' the decoding. For example, O'Neil becomes O\'Neil and then O%5C%27Neil, which decodes
        ' back to O\'Neil inside the script string.
        Return Uri.EscapeDataString(HttpUtility.JavaScriptStringEncode(value))
    End Function
End Class
