#Region "Imports"

Imports System.Data.SqlClient
Imports System.IO
Imports Newtonsoft.Json
Imports System.IO.File
Imports System.IO.StringReader
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI.Page
Imports System.Web.UI.Control
Imports Newtonsoft.Json.Linq
Imports System.Text
Imports Cylaza.Mediware.CAS.Core.Appointment
Imports Cylaza.Mediware.CAS.Core.Appointment.Patient
Imports Cylaza.Mediware.CAS.Core.Inventory
Imports Cylaza.Mediware.CAS.Core.Payroll
Imports Cylaza.Mediware.CAS.Core.Inventory.Pharmacy
Imports System.Web.Script.Serialization
Imports System.Data.OleDb
Imports System.Web.Services
Imports System.Web.Services.WebService
Imports System.Windows.Forms

#End Region

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Variables/objects"


#End Region

#Region "Doctors/Nurses/Nursing station/Techinicians"

    ''' <summary>
    ''' To Get all the Template medicines 
    ''' </summary>
    Private Sub GetTemplateMedicinesAll(ByVal TempCode As String, ByVal DoCode As String, ByVal sWord As String,
                                       ByVal Mode As String, Optional ByVal GenericCode As String = "",
                                       Optional ByVal PharmacyCode As String = "", Optional ByVal ConsultType As String = "O")

        Dim oGenFunction As New GenFunction
        Dim oMedicineBLL As New Cylaza.Mediware.CAS.Domain.MedicineBLL
        Dim oPrescriptionBLL As New Cylaza.Mediware.CAS.Domain.PrescriptionBLL
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim strMedicineText As String = ""
        Dim words() As String
        Dim AllergyDisp As Boolean
        Try

            ' The search text is upper-cased once here, so the same upper-case form goes to the
            ' lookup below and to the highlighting in the row loop. A Nothing search word skips
            ' both the upper-casing and the highlighting.
            If sWord IsNot Nothing Then
                sWord = sWord.ToUpper()
            End If

            ' Only the exact value "Y" turns the allergy flag on. A missing value or any other
            ' value passes False to both lookups.
            If Request("AllergyDisp") = "Y" Then
                AllergyDisp = True
            Else
                AllergyDisp = False
            End If
            ' Mode "GENERIC" queries generic names. Every other mode, including an empty one,
            ' queries the template's medicines with the generic, pharmacy and consultation
            ' filters. A missing Pt_no makes ToString throw here, and the Catch below then ends
            ' the call with nothing written.
            If Mode = "GENERIC" Then
                dt = oMedicineBLL.GettemplateGenerics(Request("Pt_no").ToString().Trim(), TempCode, DoCode, sWord, AllergyDisp)
            Else
                dt = oPrescriptionBLL.PrescriptionTemplateAll(Request("Pt_no").ToString().Trim(), TempCode, DoCode, sWord, GenericCode, PharmacyCode, ConsultType, AllergyDisp)
            End If

            If dt.Rows.Count > 0 Then
                ' ToTable(True) keeps one copy of rows that are equal in every column, so two
                ' identical rows yield one list item. Rows that differ in any column, such as
                ' stock, both stay.
                dt = dt.DefaultView.ToTable(True)
                sb.AppendLine("<Ul>")
            Else
                ' The empty case writes a complete list holding only the message. The loop then
                ' has no rows, and the closing tag at the end is skipped because it is already
                ' written here.
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><span style='color:red;'>No medicines found for the selected template</span></li>")
                sb.AppendLine("</Ul>")
            End If

            For Each row As DataRow In dt.Rows
                If Mode = "GENERIC" Then
                    strMedicineText = row("GenericName").ToString()
                Else
                    strMedicineText = row("MedicineName").ToString()
                End If

                If sWord IsNot Nothing Then
                    ' Splitting on single spaces gives empty entries for repeated spaces: "PARA
                    ' 500" becomes "PARA", "" and "500". The length check below skips the empty
                    ' entry, and each remaining word is highlighted in turn on the already-marked
                    ' text.
                    words = sWord.Split(" ")
                    For i As Integer = 0 To words.Count() - 1
                        If words(i).Length > 0 Then
                            strMedicineText = oGenFunction.HighlightWord(strMedicineText, words(i), "<<{0}>>")
                        End If
                    Next
                    ' Encoding happens after marking and before the markers are replaced. The
                    ' medicine text is encoded, while the "<<" and ">>" markers, now "&lt;&lt;"
                    ' and "&gt;&gt;", become the only tags. If the marked text is
                    ' "<<PARA>>CETAMOL", the result is "<span
                    ' style='color:red'>PARA</span>CETAMOL".
                    strMedicineText = HttpUtility.HtmlEncode(strMedicineText)
                    strMedicineText = strMedicineText.Replace("&lt;&lt;", "<span style='color:red'>")
                    strMedicineText = strMedicineText.Replace("&gt;&gt;", "</span>")
                Else
                    strMedicineText = HttpUtility.HtmlEncode(strMedicineText)
                End If

                '====================SHOWING STOCK IN AUTOCOMPLETE BOX=====================
                If PharmacyCode IsNot Nothing AndAlso PharmacyCode.Trim().Length > 0 Then
                    ' Stock is shown only when a pharmacy code is given. Val reads the leading
                    ' number, so "12.5" shows "( Stock: 12.5 )". A null, zero, negative or
                    ' non-numeric stock shows "(No Stock)".
                    If Not IsDBNull(row("stock")) Then
                        If Val(row("stock")) > 0 Then
                            strMedicineText = strMedicineText & " <span style='color:gray'>( Stock: " & HttpUtility.HtmlEncode(row("stock").ToString()) & " )</span>"
                        Else
                            strMedicineText = strMedicineText & " <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(No Stock)</span>"
                        End If
                    Else
                        strMedicineText = strMedicineText & " <span style='color:rgba(240, 138, 9, 1);font-size: 10px;'>(No Stock)</span>"
                    End If
                End If
                '==========================================================================

                If Mode = "GENERIC" Then
                    ' In generic mode InsertMedicine receives five arguments, with an empty item
                    ' code and medicine name. Single quotes are removed from names before JsArg,
                    ' and codes are URL-encoded.
                    sb.AppendLine("<li><a href=""javascript:InsertMedicine('" & Server.UrlEncode(row("GenericCode").ToString()) & "','" & JsArg(row("GenericName").ToString().Trim().Replace("'", "")) & "','','','" & JsArg(Mode) & "');"">" & strMedicineText & "</a></li>")
                Else


                    ' The nineteen arguments are positional, so their order must match
                    ' InsertMedicine's parameters on the page. MRP always goes out as a number
                    ' through Val, and a null DOSAGE goes out as an empty string rather than 0.
                    sb.AppendLine("<li><a href=""javascript:InsertMedicine('" & Server.UrlEncode(row("GenericCode").ToString()) & "','" & _
                                                            JsArg(row("GenericName").ToString().Trim().Replace("'", "")) & "','" & _
                                                            Server.UrlEncode(row("ItemCode").ToString()) & "','" & _
                                                            JsArg(row("MedicineName").ToString().Trim().Replace("'", "")) & "','" & _
                                                            JsArg(Mode) & "','" & _
                                                            JsArg(row("Strength")) & "','" & _
                                                            JsArg(row("FREQUENCYCODE").ToString().Trim()) & "','" & _
                                                            JsArg(row("FREQUENCY").ToString().Trim()) & "','" & _
                                                            JsArg(row("PERIODTYPE").ToString().Trim()) & "','" & _
                                                            JsArg(row("PERIOD").ToString().Trim()) & "','" & _
                                                            Val(row("MRP").ToString()) & "','" & _
                                                            IIf(IsDBNull(row("DOSAGE")), "", Val(row("DOSAGE").ToString())) & "','" & _
                                                            JsArg(row("REMARKS").ToString().Trim()) & "','" & _
                                                            JsArg(row("UOMCode").ToString().Trim()) & "','" & _
                                                            JsArg(row("UOM").ToString().Trim()) & "','" & _
                                                            JsArg(row("RouteCode").ToString().Trim()) & "','" & _
                                                            JsArg(row("Route").ToString().Trim()) & "','" & _
                                                            JsArg(row("CATAGORY").ToString().Trim()) & "','" & _
                                                            JsArg(row("FMCODE").ToString().Trim()) & "');"">" & strMedicineText & "</a></li>")

                End If
            Next

            ' Only the non-empty case still has an open list at this point.
            If dt.Rows.Count > 0 Then sb.AppendLine("</Ul>")
            Response.Write(sb.ToString())
        Catch ex As Exception
        Finally
            ' The table is disposed whether the list was written or an exception ended the call
            ' early.
            dt.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' To delete the patient file from the ftp server
    ''' </summary>
    Private Sub EMR_PatientFileDeletion(ByVal fileName As String)
        Dim oPatientBLL As New Cylaza.Mediware.CAS.Domain.PatientFileBLL
        Dim oFilesList As New Cylaza.Mediware.CAS.Core.PatientFileDto
        Dim oSettings As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim hDto As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        Dim bllDischargeSummary As New Cylaza.Mediware.CAS.Domain.DischargeSummaryBLL
        Try
            ' Hospital settings are read first because they supply the FTP path and credentials
            ' whenever the patient has no usable scanned-file path.
            hDto = oSettings.GetHospitalSettings()

            Dim strFileName As String
            Dim dtpath As New DataTable
            Dim ftpRequest As Net.FtpWebRequest
            Dim ftpResponse As Net.FtpWebResponse
            Dim strftppath As String = ""
            Dim strUserName As String
            Dim strPwd As String
            strUserName = ""
            strPwd = ""
            ' The patient's scanned-file path, looked up by the ptno request value, takes
            ' priority. Only its first row is used, and null columns become empty strings, or 0
            ' for the path ID.
            dtpath = oPatientBLL.GetScannedFilePath(Request("ptno"))
            If dtpath.Rows.Count > 0 Then
                strftppath = IIf(IsDBNull(dtpath.Rows(0).Item("SFC_FTPPATH")), "", dtpath.Rows(0).Item("SFC_FTPPATH"))
                strUserName = IIf(IsDBNull(dtpath.Rows(0).Item("SFC_FTPPATHUSNAME")), "", dtpath.Rows(0).Item("SFC_FTPPATHUSNAME"))
                strPwd = IIf(IsDBNull(dtpath.Rows(0).Item("SFC_FTPPATHPWD")), "", dtpath.Rows(0).Item("SFC_FTPPATHPWD"))
                oFilesList.ftpFilePathID = IIf(IsDBNull(dtpath.Rows(0).Item("SFN_PATHID")), 0, dtpath.Rows(0).Item("SFN_PATHID"))
            Else
                strftppath = hDto.FtpImagePath
                strUserName = hDto.FtpUserName
                strPwd = hDto.FtpPassword

            End If
            ' This covers a path row that exists but holds a null or empty path. The hospital path
            ' and its credentials replace the row's values together, so a user name from the row
            ' is never paired with the hospital path.
            If strftppath = "" Then
                strftppath = hDto.FtpImagePath
                strUserName = hDto.FtpUserName
                strPwd = hDto.FtpPassword

            End If

            ' The folder comes from the PatientFileFolder setting. IsNothing must be tested before
            ' IsNullOrEmpty, which is also true for Nothing. A missing key falls back to a default
            ' folder for the caller, while a key that is present but empty means no folder at all.
            Dim sFolderName As String = ConfigurationManager.AppSettings("PatientFileFolder")
            If Request("CallFrom") = "DS" Then
                ' Discharge summary calls (CallFrom "DS") default to DischargeSummaryFiles/, and
                ' all other calls default to PatientDocs/ below.
                If IsNothing(sFolderName) Then
                    sFolderName = "DischargeSummaryFiles/"
                ElseIf String.IsNullOrEmpty(sFolderName) Then
                    sFolderName = ""
                Else
                    sFolderName = sFolderName & "/"
                End If
            Else
                If IsNothing(sFolderName) Then
                    sFolderName = "PatientDocs/"
                ElseIf String.IsNullOrEmpty(sFolderName) Then
                    sFolderName = ""
                Else
                    sFolderName = sFolderName & "/"
                End If
            End If
            ' For path "ROOT", setting "Docs" and file "a.pdf", this gives "ROOT/Docs/a.pdf". With
            ' an empty setting it gives "ROOT/a.pdf".
            strFileName = strftppath & "/" & sFolderName & fileName



            ' Get the FTP Server
            ftpRequest = CType(Net.FtpWebRequest.Create(strFileName), Net.FtpWebRequest)
            ftpRequest.Credentials = New Net.NetworkCredential(strUserName, strPwd)
            ' The request deletes the single file at that address with the resolved credentials.
            ' An FTP error surfaces as an exception from GetResponse.
            ftpRequest.Method = Net.WebRequestMethods.Ftp.DeleteFile


            ' Get the ftp response
            ftpResponse = CType(ftpRequest.GetResponse(), Net.FtpWebResponse)
            ftpResponse = CType(ftpRequest.GetResponse(), Net.FtpWebResponse)

            ' The database record is removed only after the FTP delete has returned. If the delete
            ' throws, the record stays and the error is logged instead. The fileid request value
            ' picks the record, through the discharge summary BLL for "DS" and otherwise through
            ' the patient file BLL together with ptno.
            ftpResponse.Close()
            If Request("CallFrom") = "DS" Then
                bllDischargeSummary.DeletePatientFile(Request("fileid"))
            Else
                oPatientBLL.DeletePatientFile(Request("fileid"), Request("ptno"))
            End If
        Catch ex As Exception
            Dim oGenFunction As New GenFunction
            ' Errors are logged with the method name and request URL. This method writes no
            ' response text in either case.
            oGenFunction.AddToLogFile("Method : " + Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' To get all the lab techinision names from db
    ''' </summary>
    Private Sub EMR_GetRadiologyTableTechnisionName(ByVal sFilter As String)

        Dim words() As String
        Dim oGenFunction As New GenFunction
        Dim oRadiologyRequestFormBLL As New Cylaza.Mediware.CAS.Domain.RadiologyRequestFormBLL()
        Dim dt As New DataTable
        Dim sb As New Text.StringBuilder
        Dim strTechText, sControlID As String
        strTechText = ""
        sControlID = ""
        Try

            ' The same sFilter text drives both the lookup and the highlighting below.
            dt = oRadiologyRequestFormBLL.GetDistinctTechnisionName(sFilter)
            ' ctrlId is optional. When it is given, it is passed as a second argument to
            ' InsertTechName.
            If Not IsNothing(Request("ctrlId")) Then
                sControlID = Request("ctrlId")
            End If
            ' Unlike the medicine list, an empty result writes an empty response rather than a
            ' "not found" item, because the list tags are written only when rows exist.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each row As DataRow In dt.Rows
                ' Words are split and highlighted as in GetTemplateMedicinesAll, but here the
                ' filter is not upper-cased first.
                words = sFilter.Split(" ")
                strTechText = row("TechName").ToString()
                For i As Integer = 0 To words.Count() - 1
                    If words(i).Length > 0 Then
                        strTechText = oGenFunction.HighlightWord(strTechText, words(i), "<<{0}>>")
                    End If
                Next
                ' The marked name is encoded and the markers are then restored as spans. The link
                ' argument uses the unhighlighted, trimmed name.
                strTechText = HttpUtility.HtmlEncode(strTechText)
                strTechText = strTechText.Replace("&lt;&lt;", "<span style='color:red'>")
                strTechText = strTechText.Replace("&gt;&gt;", "</span>")
                If Not String.IsNullOrEmpty(sControlID) Then
                    sb.AppendLine("<li><a href=""javascript:InsertTechName('" & JsArg(row("TechName").ToString().Trim()) & "','" & JsArg(sControlID) & "');"">" & strTechText & "</a></li>")
                Else
                    sb.AppendLine("<li><a href=""javascript:InsertTechName('" & JsArg(row("TechName").ToString().Trim()) & "');"">" & strTechText & "</a></li>")
                End If
            Next

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
        Finally
            dt.Dispose()
        End Try
    End Sub

#End Region

End Class
