#Region "IMPORT DIRECTIVES"

Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data


#End Region

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds an argument for a javascript: href. JavaScriptStringEncode makes the value fit inside
    ''' a single-quoted script literal, and EscapeDataString then percent-encodes it so it can sit
    ''' in a URL. The browser decodes the percent-escapes before running the script. A Nothing value
    ''' becomes an empty string. For example, "A B" passes the first step unchanged and becomes
    ''' "A%20B", which the page sees again as "A B".
    ''' </summary>
    Private Shared Function JsHrefArg(ByVal value As String) As String
        Return Uri.EscapeDataString(HttpUtility.JavaScriptStringEncode(If(value, "")))
    End Function


    ''' <summary>
    ''' Writes an HTML list of laundry vendors that match sFilter, for an autocomplete popup. Each
    ''' item calls the client function InsertVendors with the vendor code, the vendor name and
    ''' senderName, so the page knows which input asked. When no rows come back, nothing is written.
    ''' On an exception the error is logged and nothing is written either, because Response.Write
    ''' only runs after the whole list is built.
    ''' </summary>
    Private Sub Laundry_Vendors(ByVal sFilter As String, ByVal senderName As String)
        Dim dt As New DataTable
        Dim mLaundry As LaundryBLL

        Dim mSB As New Text.StringBuilder
        Dim mNewString As String = ""
        mLaundry = New LaundryBLL
        Dim mSearchCriteria As String()
        Try
            ' The filter is uppercased before the lookup, so the same uppercase terms are used
            ' both for the query and for highlighting.
            sFilter = sFilter.ToUpper
            dt = mLaundry.loadVendors(sFilter)
            If dt.Rows.Count > 0 Then
                mSB.AppendLine("<Ul>")
            End If
            For Each RowDE As DataRow In dt.Rows
                ' Splitting on a single space turns repeated spaces into empty entries. The Length
                ' check below skips those. For example, "AB  CD" gives "AB", "", "CD", and only
                ' two terms are highlighted.
                mSearchCriteria = sFilter.Split(" ")
                ' The name is HTML-encoded before the markers are added. Any literal angle
                ' brackets in the data become entities, so only the << and >> markers turn into
                ' span tags below.
                mNewString = HttpUtility.HtmlEncode(RowDE.Item("VENDORNAME").ToString())
                For indx As Integer = 0 To mSearchCriteria.Count - 1
                    If mSearchCriteria(indx).Length > 0 Then
                        mNewString = GenFunction.HighlightWord(mNewString, mSearchCriteria(indx), "<<{0}>>")
                    End If
                Next
                ' The << and >> markers added by HighlightWord's "<<{0}>>" pattern are only turned
                ' into real red span tags after all terms are processed. This keeps later terms
                ' from matching inside markup added for earlier ones.
                mNewString = mNewString.Replace("<<", "<span style='color:red'>")
                mNewString = mNewString.Replace(">>", "</span>")


                mSB.AppendLine("<li><a href=""javascript:InsertVendors('" & JsHrefArg(RowDE.Item("VENDORCODE").ToString.Trim) & "','" & JsHrefArg(RowDE.Item("VENDORNAME").ToString.Trim) & "','" & JsHrefArg(senderName) & "');"">" & mNewString & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                mSB.AppendLine("</Ul>")
            End If

            Me.Response.Write(mSB.ToString)

        Catch ex As Exception
            Dim objFX As New GenFunction
            objFX.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()

        End Try
    End Sub


    ''' <summary>
    ''' Writes the ironing rate and the washing rate for one vendor and item as a single text
    ''' "ironing&amp;washing". For example, 12.5 and 20 give "12.5&amp;20", and the client splits
    ''' the two on "&amp;". The Double values are turned into text with the current culture's number
    ''' format. On an exception the error is logged and nothing is written.
    ''' </summary>
    Private Sub Laundry_GetVendorRate(Optional ByVal VendorCode As String = "", Optional ByVal ItemCode As String = "")
        Dim mLaundry As LaundryBLL
        mLaundry = New LaundryBLL


        Dim mIroningRate As Double
        Dim mWashingRate As Double

        Dim mRetvalue As String = ""

        Try
            mIroningRate = mLaundry.GetIroningRateOFvendor(VendorCode, ItemCode)
            mWashingRate = mLaundry.GetWashingRateOFvendor(VendorCode, ItemCode)

            mRetvalue = mIroningRate & "&" & mWashingRate

            Me.Response.Write(mRetvalue)
            Exit Sub
        Catch ex As Exception
            Dim objFX As New GenFunction
            objFX.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


    ''' <summary>
    ''' Writes the tailor autocomplete list in the same way as Laundry_Vendors, using loadTailors
    ''' and the TAILORCODE and TAILORNAME columns. Each item calls InsertTailors. When senderName is
    ''' left out, it is passed as an empty argument.
    ''' </summary>
    Private Sub Laundry_Tailors(ByVal sFilter As String, Optional ByVal senderName As String = "")
        Dim dt As New DataTable
        Dim mLaundry As LaundryBLL

        Dim mSB As New Text.StringBuilder
        Dim mNewString As String = ""
        mLaundry = New LaundryBLL
        Dim mSearchCriteria As String()
        Try
            sFilter = sFilter.ToUpper
            dt = mLaundry.loadTailors(sFilter)
            If dt.Rows.Count > 0 Then
                mSB.AppendLine("<Ul>")
            End If
            For Each RowDE As DataRow In dt.Rows
                mSearchCriteria = sFilter.Split(" ")
                mNewString = RowDE.Item("TAILORNAME").ToString()
                For indx As Integer = 0 To mSearchCriteria.Count - 1
                    If mSearchCriteria(indx).Length > 0 Then
                        mNewString = GenFunction.HighlightWord(mNewString, mSearchCriteria(indx), "<<{0}>>")
                    End If
                Next
                mNewString = mNewString.Replace("<<", "<span style='color:red'>")
                mNewString = mNewString.Replace(">>", "</span>")


                mSB.AppendLine("<li><a href=""javascript:InsertTailors('" & JsHrefArg(RowDE.Item("TAILORCODE").ToString.Trim) & "','" & JsHrefArg(RowDE.Item("TAILORNAME").ToString.Trim) & "','" & JsHrefArg(senderName) & "');"">" & mNewString & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                mSB.AppendLine("</Ul>")
            End If

            Me.Response.Write(mSB.ToString)

        Catch ex As Exception
            Dim objFX As New GenFunction
            objFX.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            dt.Dispose()

        End Try
    End Sub

    ''' <summary>
    ''' Writes the tailoring rate for one tailor and item as a bare number. On an exception the
    ''' error is logged and nothing is written.
    ''' </summary>
    Private Sub Laundry_GetTailorRate(Optional ByVal TailorCode As String = "", Optional ByVal ItemCode As String = "")


        Dim mLaundry As LaundryBLL
        mLaundry = New LaundryBLL

        Try
            Dim mTailorRate As Double = mLaundry.GetTailoringRateOFTailor(TailorCode, ItemCode)
            Me.Response.Write(mTailorRate)
            Exit Sub

        Catch ex As Exception
            Dim objFX As New GenFunction
            objFX.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the housekeeping location autocomplete list. Unless _fulCondition is True, only rows
    ''' whose STATUS is 'Active' are listed. Unlike the laundry lists, an empty result writes a
    ''' single "No Data Found" item. The RetriveHKLocation call sits outside any Try block, so its
    ''' exceptions reach the caller.
    ''' </summary>
    Private Sub HouseKeeping_Locations(Optional ByVal sFilter As String = "", Optional ByVal senderName As String = "", Optional ByVal _fulCondition As Boolean = False)
        Dim dt As DataTable
        Dim mLocation As HouseKeepingBLL = New HouseKeepingBLL()
        dt = New DataTable
        Dim mSB As Text.StringBuilder
        Dim dtActive As DataTable = New DataTable
        mSB = New Text.StringBuilder

        ' The filter is trimmed, single quotes are doubled and the text is uppercased before the
        ' lookup. Highlighting further down uses the raw sFilter instead.
        dt = mLocation.RetriveHKLocation(sFilter.Trim.Replace("'", "''").ToUpper(), "")
        If dt.Rows.Count > 0 Then
            Try
                If _fulCondition = True Then
                    dtActive = dt
                Else
                    ' CopyToDataTable throws when Select returns no rows. In that case the Catch
                    ' below runs, dtActive keeps its initial empty table, and "No Data Found" is
                    ' written.
                    dtActive = dt.Select("STATUS = 'Active'", "STATUS", DataViewRowState.CurrentRows).CopyToDataTable
                End If
            Catch ex As Exception
                dt.Clear()
                dtActive.Dispose()
            End Try
        End If

        If dtActive.Rows.Count > 0 Then
            mSB.AppendLine("<Ul>")

            For Each rwDetailsDE As DataRow In dtActive.Rows

                mSB.AppendLine("<li><a href=""javascript:InsertLocations('" & rwDetailsDE.Item("HL_CODE") & "','" & rwDetailsDE.Item("HLC_LOCATION").ToString.Replace("'", "\'") & "', '" & JsHrefArg(senderName) & "');"">" & GenFunction.HighlightWord(rwDetailsDE.Item("HLC_LOCATION").ToString, sFilter, "") & "</a></li>")

            Next

            mSB.AppendLine("</Ul>")
        Else
            mSB.AppendLine("<Ul>")
            mSB.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
            mSB.AppendLine("</Ul>")
        End If


        Me.Response.Write(mSB.ToString)

    End Sub

#Region "NursingStation Surgery and Doctor Fecther"

    ''' <summary>
    ''' Writes the surgery type list for SearchVal. Each item's onclick passes the description first
    ''' and then the code to InsertSurgeryType. An empty result writes "No Data Found", and an
    ''' exception is logged with nothing written.
    ''' </summary>
    Private Sub NS_GetSurgeryType(Optional ByVal SearchVal As String = "")
        Dim dt As New DataTable
        Dim mSurgeryRequest As IPSurgeryRequestBLL
        Dim mStrBuild As New System.Text.StringBuilder
        mSurgeryRequest = New IPSurgeryRequestBLL

        Try
            dt = mSurgeryRequest.GetSurgeryType(SearchVal)
            If dt.Rows.Count > 0 Then
                mStrBuild.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    mStrBuild.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertSurgeryType('" & JsAttrArg(dr("STC_DESC").ToString()) & "','" & JsAttrArg(dr("ST_CODE").ToString()) & "');"">" & GenFunction.HighlightWord(dr("STC_DESC").ToString(), SearchVal, "") & "</a></li>")
                Next
                mStrBuild.AppendLine("</Ul>")
            Else
                mStrBuild.AppendLine("<Ul>")
                mStrBuild.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                mStrBuild.AppendLine("</Ul>")
            End If
            Me.Response.Write(mStrBuild.ToString)
        Catch ex As Exception
            Dim objFX As New GenFunction
            objFX.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes the surgery name list for a surgery type and search text. The query is scoped to the
    ''' session's HoCode. When the request carries a DoCode, it is also scoped to that doctor. The
    ''' request's txid value is passed back to the client in every item. A missing HoCode in the
    ''' session makes ToString throw; that error is logged and nothing is written.
    ''' </summary>
    Private Sub NS_GetSurgeryName(Optional ByVal SurType As String = "", Optional ByVal SearchVal As String = "")
        Dim dt As New DataTable
        Dim mSurgeryRequest As IPSurgeryRequestBLL
        Dim mStrBuild As New System.Text.StringBuilder
        mSurgeryRequest = New IPSurgeryRequestBLL
        Dim DocCode As String = ""
        Dim DocRead As Boolean = False
        Dim mSur As String = ""
        Dim Surgery As String
        Try
            If IsNothing(SearchVal) = False Then
                Surgery = SearchVal
            Else
                Surgery = ""
            End If

            ' DocRead becomes True only when DoCode is not empty. It tells GetSurgeryNameByType
            ' whether DocCode should be applied.
            If Len(Request("DoCode")) > 0 Then
                DocCode = Request("DoCode")
                DocRead = True
            End If
            If Len(Request("txid")) > 0 Then
                mSur = Request("txid")
            End If
            dt = mSurgeryRequest.GetSurgeryNameByType(SurType.Trim, Surgery, Session("HoCode").ToString(), DocRead, DocCode)
            Dim sT_Code_id As String = ""
            Dim sT_Code_desc As String = ""
            If dt.Rows.Count > 0 Then
                mStrBuild.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    ' The type description is looked up in the full surgery type list by matching
                    ' ST_CODE. A null ST_CODE, or a code with no match, gives an empty
                    ' description.
                    If (IsDBNull(dr("ST_CODE"))) = False Then
                        sT_Code_id = dr("ST_CODE")
                        Dim Dtst As DataTable = (New Cylaza.Mediware.CAS.Domain.IPSurgeryRequestBLL).GetSurgeryType("")
                        If Dtst.Select("[ST_CODE]='" & sT_Code_id & "'").Count > 0 Then
                            sT_Code_desc = Dtst.Select("[ST_CODE]='" & sT_Code_id & "'")(0)("STC_DESC")
                        Else
                            sT_Code_desc = ""
                        End If
                    Else
                        sT_Code_id = ""
                        sT_Code_desc = ""
                    End If
                    ' The two branches differ only in the visible label. When SRC_ECLAIMCODE is
                    ' present, the label is prefixed with it; for example, code "X1" and
                    ' description "Hernia" show "(X1) Hernia". In both branches, the alias follows
                    ' in grey after " - ". The onclick always passes eight arguments in this
                    ' order: description, code, hours, e-claim code, type id, type description,
                    ' alias and txid.
                    If (IsDBNull(dr("SRC_ECLAIMCODE"))) = False Then
                        mStrBuild.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertSurgeryName('" & JsAttrArg(dr("SRC_DESC").ToString()) & "','" & JsAttrArg(dr("SR_CODE").ToString()) & "','" & JsAttrArg(dr("SRN_HOURS").ToString()) & "','" & JsAttrArg(dr("SRC_ECLAIMCODE").ToString()) & "','" & JsAttrArg(sT_Code_id) & "','" & JsAttrArg(sT_Code_desc) & "','" & JsAttrArg(dr("SRC_ALIAS").ToString()) & "','" & JsAttrArg(mSur) & "');"">" & GenFunction.HighlightWord("(" & dr("SRC_ECLAIMCODE").ToString() & ") " & dr("SRC_DESC").ToString(), Surgery, "") & " - <span style='color:#C0C0C1;font-style: italic;'>" & GenFunction.HighlightWord(dr("SRC_ALIAS").ToString(), Surgery, "") & "</span></a></li>")
                    Else
                        mStrBuild.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertSurgeryName('" & JsAttrArg(dr("SRC_DESC").ToString()) & "','" & JsAttrArg(dr("SR_CODE").ToString()) & "','" & JsAttrArg(dr("SRN_HOURS").ToString()) & "','" & JsAttrArg(dr("SRC_ECLAIMCODE").ToString()) & "','" & JsAttrArg(sT_Code_id) & "','" & JsAttrArg(sT_Code_desc) & "','" & JsAttrArg(dr("SRC_ALIAS").ToString()) & "','" & JsAttrArg(mSur) & "');"">" & GenFunction.HighlightWord("" & dr("SRC_DESC").ToString(), Surgery, "") & " - <span style='color:#C0C0C1;font-style: italic;'>" & GenFunction.HighlightWord(dr("SRC_ALIAS").ToString(), Surgery, "") & "</span></a></li>")
                    End If
                Next
                mStrBuild.AppendLine("</Ul>")
            Else
                mStrBuild.AppendLine("<Ul>")
                mStrBuild.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                mStrBuild.AppendLine("</Ul>")
            End If
            Me.Response.Write(mStrBuild.ToString)
        Catch ex As Exception
            Dim objFX As New GenFunction
            objFX.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Writes the doctor list for the session's HoCode. When DocType is "S", each item calls
    ''' InsertSurgenDoctor. For any other DocType, each item calls InsertAnaesDoctor. Txid is echoed
    ''' back to the client as the third argument.
    ''' </summary>
    Private Sub NS_GetDoctorsList(ByVal DocType As String, Optional ByVal SearchVal As String = "", Optional ByVal Txid As String = "")
        Dim dt As New DataTable
        Dim mSurgeryRequest As IPSurgeryRequestBLL
        Dim mStrBuild As New System.Text.StringBuilder
        mSurgeryRequest = New IPSurgeryRequestBLL
        Try
            dt = mSurgeryRequest.GetDoctorsList(DocType, SearchVal, Session("HoCode"))
            If dt.Rows.Count > 0 Then
                mStrBuild.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    If DocType = "S" Then
                        ' SPC_TYPE is read and compared late-bound as Object. A doctor whose
                        ' SPC_TYPE is "S" gets an extra "S" badge span after the highlighted name;
                        ' every other doctor is listed without it.
                        Dim typ = dr("SPC_TYPE")
                        If typ = "S" Then
                            mStrBuild.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertSurgenDoctor('" & dr("DOC_NAME").Replace("'", "\'") & "','" & dr("DO_CODE") & "','" & JsAttrArg(Txid) & "');"">" & GenFunction.HighlightWord(dr("DOC_NAME").ToString(), SearchVal, "") & "<span class='spanclass'>S</span></a></li>")
                        Else
                            mStrBuild.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertSurgenDoctor('" & dr("DOC_NAME").Replace("'", "\'") & "','" & dr("DO_CODE") & "','" & JsAttrArg(Txid) & "');"">" & GenFunction.HighlightWord(dr("DOC_NAME").ToString(), SearchVal, "") & "</a></li>")
                        End If
                    Else
                        mStrBuild.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertAnaesDoctor('" & dr("DOC_NAME").Replace("'", "\'") & "','" & dr("DO_CODE") & "','" & JsAttrArg(Txid) & "');"">" & GenFunction.HighlightWord(dr("DOC_NAME").ToString(), SearchVal, "") & "</a></li>")
                    End If

                Next
                mStrBuild.AppendLine("</Ul>")
            Else
                mStrBuild.AppendLine("<Ul>")
                mStrBuild.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                mStrBuild.AppendLine("</Ul>")
            End If
            Me.Response.Write(mStrBuild.ToString)
        Catch ex As Exception
            Dim objFX As New GenFunction
            objFX.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region

End Class
