Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Data
Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Reflection
Imports System.Web


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Looks up every row for one bed through IPBedStatusBLL.GetBeddetails and writes a popup
    ''' fragment to the Response. The fragment has a title bar with a close button, a summary of the
    ''' bed number and occupant counts, and a table with one labelled block per row. Any exception
    ''' is logged through GenFunction. Because Response.Write is the last step in the Try, a failure
    ''' partway through sends nothing to the client.
    ''' </summary>
    Private Sub NS_LoadBedDetails(ByVal BedNo As String)
        Dim objPatientBLL As New PatientBLL()
        Dim objNSPatientSearchBLL As New NSPatientSearchBLL()
        Dim objSettingsBLL As New SettingsBLL()
        Dim objHospitalSettings As New HospitalSettingsDto
        Dim dtbData As New DataTable
        Dim dtbOccupBy As New DataTable
        Dim sbHTMLString As New System.Text.StringBuilder
        Dim objGenFun As New GenFunction
        Dim dtbBedInformation As New DataTable
        Dim PatientCount As Integer = 0

        Dim PtRowCount As Integer = 0

        Dim PatientCount11 As Integer = 1
        Dim vDate As String
        Dim dr, drow As DataRow

        Try

            Dim objBedInfo As New IPBedStatusBLL
            dtbBedInformation = objBedInfo.GetBeddetails(BedNo)
            ' With no rows the method returns before writing anything, so the client gets an empty
            ' body. The return also keeps the Rows(0) reads below from running on an empty table.
            If dtbBedInformation.Rows.Count = 0 Then
                Return

            End If

            vDate = dtbBedInformation.Rows.Count


            If IsDBNull(BedNo) = False Then
            End If

            sbHTMLString.AppendLine(" <div class='LGBorder' id='DivBedDetails' style='width:100%; height: auto;box-sizing:border-box;padding:2px; background: #fff; outline: none; border: 0; margin: 0px; border-radius: 2px; font-size: 11px; color: black; z-index: 1000;' >")
            sbHTMLString.AppendLine(" <h1 id='div_PopupH1' class='div_PopupH1' style='margin: 0px; width: 100%; box-sizing: border-box; padding: 0px; background-color: rgb(136, 136, 136); background-image: none; color: white'>Patient Information</h1>")
            sbHTMLString.AppendLine(" <div id='DivCloseButton' style='cursor:pointer;position: absolute; top: 7px; padding: 3px !important; right: 7px; width: 15px; height: 20px; border-bottom-color: white; border-bottom-width: 1px; background-color: rgb(211, 71, 27);'>")
            sbHTMLString.AppendLine(" <img src='../Img/whiteclose.png' id='btnDialogClose' style='margin-left: -3px;' title='Close'>")
            sbHTMLString.AppendLine("  </div>")

            ' OCCUPTYPE "P" counts as a patient, and "B" or a null OCCUPTYPE counts as a
            ' bystander. Any other value is counted in neither total. For example, rows P, B, null
            ' and X give PatientCount 1 and PtRowCount 2.
            For Each dr In dtbBedInformation.Select()
                If IsDBNull(dr("OCCUPTYPE")) = False Then
                    If dr("OCCUPTYPE") = "P" Then
                        PatientCount = PatientCount + 1
                    ElseIf dr("OCCUPTYPE") = "B" Then
                        PtRowCount = PtRowCount + 1
                    End If
                Else
                    PtRowCount = PtRowCount + 1
                End If
            Next

            sbHTMLString.AppendLine("<div class='LGBorder' style='width:100%;box-sizing:border-box;padding:3px'>")
            sbHTMLString.AppendLine("<div class='LGBorder' style='width:100%;color:black;padding:10px;box-sizing:border-box;background-color: rgb(240, 240, 240);'>")
            sbHTMLString.AppendLine("<table style='width:100%'>")

            sbHTMLString.AppendLine("<tr><td style ='font-weight: bold;width:23%;text-align:center;cursor:default;font-size:12px' >Bed No:</td>")
            ' The bed number is read from the first row only, so with several occupants only that
            ' row's BDC_NO is shown.
            sbHTMLString.AppendLine("<td style ='font-weight: bold;text-align:center;cursor:default;font-size:12px' ><span style='color:red;font-size:13px;'> <b>" & dtbBedInformation.Rows(0)("BDC_NO") & " </b></span></td>")
            ' Each count part is omitted when its count is zero, so a bed with 2 patients and no
            ' bystanders shows only the "2 Patients" part. When both counts are non-zero, the two
            ' parts are joined with nothing between them.
            sbHTMLString.AppendLine("<td  style ='font-weight: bold;cursor:default;text-align:center;font-size:12px' >" & IIf(PatientCount = 0, "", "<span style='color:red;font-size:13px;'> <b> " & PatientCount & " </b></span>" & ("Patients")) & "" & IIf(PtRowCount = 0, "", "<span style='color:red;font-size:13px;'> <b> " & PtRowCount & " </b></span>" & ("Bystander")) & "</td>")
            sbHTMLString.AppendLine("</tr>")
            sbHTMLString.AppendLine("</table>")
            sbHTMLString.AppendLine("</div>")

            PatientCount11 = 1

            sbHTMLString.AppendLine("<div class='LGBorder' style='width:100%;box-sizing:border-box;padding:5px;margin-top:3px;'>")
            sbHTMLString.AppendLine("<table id='tblpatDetails' class='CommonTable dataTable'  style='width:100%;margin-top:0px;'>")
            sbHTMLString.AppendLine("<thead>")
            sbHTMLString.AppendLine(" <tr style='font-size:19px;'> ")
            ' The same bed number and count summary is repeated as the header row of the details
            ' table.
            sbHTMLString.AppendLine("<td  style ='font-weight: bold;background-color:#a3a3a3;cursor:default;padding-top: 10px;padding-bottom:10px;font-size:12px' >Bed No: <span style='color:red;font-size:13px;'> <b>" & dtbBedInformation.Rows(0)("BDC_NO") & " </b></span></td>")
            sbHTMLString.AppendLine("<td  style ='font-weight: bold;background-color:#a3a3a3;cursor:default;padding-top: 10px;padding-bottom:10px;font-size:12px' >" & IIf(PatientCount = 0, "", "<span style='color:red;font-size:13px;'> <b> " & PatientCount & " </b></span>" & ("Patients")) & "" & IIf(PtRowCount = 0, "", "<span style='color:red;font-size:13px;'> <b> " & PtRowCount & " </b></span>" & ("Bystander")) & "</td>")
            sbHTMLString.AppendLine(" </tr> ")
            sbHTMLString.AppendLine("</thead>")

            sbHTMLString.AppendLine("<tbody>")


            ' Each row of the bed data gets nine label/value rows plus an empty spacer row, in the
            ' order the table returns them.
            For Each drow In dtbBedInformation.Select()
                sbHTMLString.AppendLine("<tr>")
                sbHTMLString.AppendLine("<td  style ='font-weight: bold;  cursor:default;'>Patient Name</td>")
                If IsDBNull(drow("PTC_PTNAME")) = False Then
                    ' Text values are HTML-encoded before output. A null column produces an empty
                    ' cell instead of the text of DBNull.
                    sbHTMLString.AppendLine("  <td style='cursor:text' >" & HttpUtility.HtmlEncode(drow("PTC_PTNAME").ToString()) & " </td>")
                Else
                    sbHTMLString.AppendLine("  <td style='cursor:text' > </td>")
                End If
                sbHTMLString.AppendLine("</tr>")
                sbHTMLString.AppendLine("<tr>")
                sbHTMLString.AppendLine("<td  style ='font-weight: bold;  cursor:default;'>Patient ID</td>")
                If IsDBNull(drow("PT_NO")) = False Then
                    sbHTMLString.AppendLine("  <td style='cursor:text' >" & HttpUtility.HtmlEncode(drow("PT_NO").ToString()) & " </td>")
                Else
                    sbHTMLString.AppendLine("  <td style='cursor:text' > </td>")
                End If
                sbHTMLString.AppendLine("</tr>")
                sbHTMLString.AppendLine("<tr>")
                sbHTMLString.AppendLine("<td  style ='font-weight: bold;  cursor:default;'>Ip No</td>")
                If IsDBNull(drow("IP_NO")) = False Then
                    sbHTMLString.AppendLine("  <td style='cursor:text' >" & HttpUtility.HtmlEncode(drow("IP_NO").ToString()) & " </td>")
                Else
                    sbHTMLString.AppendLine("  <td style='cursor:text' > </td>")
                End If
                sbHTMLString.AppendLine("</tr>")

                sbHTMLString.AppendLine("<tr>")
                sbHTMLString.AppendLine("<td  style ='font-weight: bold;  cursor:default;'>Occupied By</td>")
                If IsDBNull(drow("OCCUPTYPE")) = False Then
                    ' Any non-null OCCUPTYPE other than "P" is labelled ByStander here. The
                    ' earlier tally differs: it leaves values other than "P" and "B" uncounted.
                    sbHTMLString.AppendLine("  <td style='cursor:text;font-weight:bold;' >" & (IIf(drow("OCCUPTYPE") = "P", "Patient", "ByStander")) & " </td>")
                Else
                    sbHTMLString.AppendLine("  <td style='cursor:text'> </td>")
                End If
                sbHTMLString.AppendLine("</tr>")

                sbHTMLString.AppendLine("<tr>")
                sbHTMLString.AppendLine("<td  style ='font-weight: bold;  cursor:default;'>Scheme</td>")
                If IsDBNull(drow("SCC_DESC")) = False Then
                    sbHTMLString.AppendLine("  <td style='cursor:text' >" & HttpUtility.HtmlEncode(drow("SCC_DESC").ToString()) & " </td>")
                Else
                    sbHTMLString.AppendLine("  <td style='cursor:text' > </td>")
                End If
                sbHTMLString.AppendLine("</tr>")

                sbHTMLString.AppendLine("<tr>")
                sbHTMLString.AppendLine("<td  style ='font-weight: bold;  cursor:default;'>Gender/Age</td>")
                ' Both PTC_SEX and AGE must be non-null for this cell to be filled. If either is
                ' null, the whole cell is left empty rather than showing half of the pair.
                If IsDBNull(drow("PTC_SEX")) = False And IsDBNull(drow("AGE")) = False Then
                    sbHTMLString.AppendLine("  <td style='cursor:text' >" & HttpUtility.HtmlEncode(drow("PTC_SEX").ToString()) & " / " & HttpUtility.HtmlEncode(drow("AGE").ToString()) & " </td>")
                Else
                    sbHTMLString.AppendLine("  <td style='cursor:text' > </td>")
                End If
                sbHTMLString.AppendLine("</tr>")

                sbHTMLString.AppendLine("<tr>")
                sbHTMLString.AppendLine("<td  style ='font-weight: bold;  cursor:default;'>Admit date</td>")
                If IsDBNull(drow("IPD_DATE")) = False Then
                    ' Dates go through GenFunction.GetDateString with a day/month/year pattern on
                    ' a 12-hour clock with an AM/PM marker.
                    sbHTMLString.AppendLine("  <td style='cursor:text' >" & objGenFun.GetDateString(drow("IPD_DATE"), "dd/MM/yyyy hh:mm tt") & " </td>")
                Else
                    sbHTMLString.AppendLine("  <td style='cursor:text' > </td>")
                End If
                sbHTMLString.AppendLine("</tr>")

                sbHTMLString.AppendLine("<tr>")
                sbHTMLString.AppendLine("<td  style ='font-weight: bold;  cursor:default;'>Discharge Date</td>")
                ' A null IPD_DISC leaves the discharge cell blank.
                If IsDBNull(drow("IPD_DISC")) = False Then
                    sbHTMLString.AppendLine("  <td style='cursor:text'>" & objGenFun.GetDateString(drow("IPD_DISC"), "dd/MM/yyyy hh:mm tt") & " </td>")
                Else
                    sbHTMLString.AppendLine("  <td style='cursor:text'> </td>")
                End If
                sbHTMLString.AppendLine("</tr>")

                sbHTMLString.AppendLine("<tr>")
                sbHTMLString.AppendLine("<td style ='font-weight: bold;  cursor:default;'>Status</td>")
                If IsDBNull(drow("pttype")) = False Then
                    ' pttype "VI" shows vip.png and "VV" shows vvip.png. Any other non-null value
                    ' writes an empty cell, just as a null value does.
                    sbHTMLString.AppendLine("  <td style='cursor:text'>" & IIf(drow("pttype") = "VI", ("<img src='../Img/vip.png' alt='' >"), IIf(drow("pttype") = "VV", ("<img src='../Img/vvip.png' alt='' >"), "")) & " </td>")
                Else
                    sbHTMLString.AppendLine("  <td style='cursor:text'> </td>")
                End If

                sbHTMLString.AppendLine("</tr>")
                ' This blank row separates one occupant's block from the next in the table.
                sbHTMLString.AppendLine("<tr style ='font-weight: bold;  '> ")
                sbHTMLString.AppendLine("<td  style ='font-weight: bold;  '></td>")
                sbHTMLString.AppendLine("<td style ='font-weight: bold;  '></td>")
                sbHTMLString.AppendLine("</tr>")


            Next

            ' The closings run in order: tbody, table, the bordered wrapper opened before the
            ' details table, the outer bordered wrapper opened before the summary, and finally
            ' DivBedDetails. The DivCloseButton div was already closed right after its image.
            sbHTMLString.AppendLine(" </tbody>")
            sbHTMLString.AppendLine("</table>")

            sbHTMLString.AppendLine("  </div>")
            sbHTMLString.AppendLine("  </div>")

            PatientCount11 = PatientCount11 + 1
            sbHTMLString.AppendLine(" </div>")

            ' The whole fragment is written in a single call, so the client receives either the
            ' complete popup or nothing.
            Response.Write(sbHTMLString.ToString())

        Catch ex As Exception
            ' The log entry records the current method name, the exception message and the raw URL
            ' of the request that failed.
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Lists the doctors returned by DoctorBLL.GetAllDoctorsfromSpeciality for the given code and
    ''' search word. Each doctor becomes a link whose onclick calls the client function
    ''' InsertDoctor. The result is written straight to the Response as an unordered list.
    ''' </summary>
    Private Sub EMR_AllDocFromSpeciality(ByVal DoCode As String, Optional ByVal sWord As String = "")

        Dim objObj As New DoctorBLL()
        Dim dtbResult As New DataTable
        Dim sbHTMLString As New System.Text.StringBuilder
        Dim Description As String = String.Empty
        Dim rw, rwc As DataRow
        Dim objGenFun As GenFunction

        Try
            ' Single quotes in the search word are doubled before the lookup. The doubled form is
            ' also what HighlightWord receives later, so highlighting works on that same text.
            If sWord.Length > 0 Then
                sWord = sWord.Replace("'", "''")
            End If
            dtbResult = objObj.GetAllDoctorsfromSpeciality(DoCode, sWord)
            ' The list tags are written only when rows exist. An empty result therefore writes an
            ' empty string.
            If dtbResult.Rows.Count > 0 Then
                sbHTMLString.AppendLine("<Ul>")
            End If

            ' When the request carries ctrlId, it is passed to InsertDoctor as a middle argument
            ' between the name and Do_Code. It is JavaScript-encoded and then attribute-encoded
            ' because it sits inside a double-quoted onclick attribute. Without ctrlId,
            ' InsertDoctor receives only the name and the code.
            If Request("ctrlId") <> "" Then
                For Each rw In dtbResult.Rows
                    ' Single quotes in Doc_Name become \' so the name stays inside its
                    ' single-quoted JavaScript argument. A name containing ' is therefore passed
                    ' as \' and does not end the string early.
                    sbHTMLString.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertDoctor('" & rw("Doc_Name").ToString.Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & rw("Do_Code") & "');" & Chr(34) & ">" & GenFunction.HighlightWord(rw("Doc_Name").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each rwc In dtbResult.Rows
                    sbHTMLString.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertDoctor('" & rwc("Doc_Name").ToString.Replace("'", "\'") & "','" & rwc("Do_Code") & "');" & Chr(34) & ">" & GenFunction.HighlightWord(rwc("Doc_Name").ToString(), sWord, "") & "</a></li>")
                Next

            End If
            If dtbResult.Rows.Count > 0 Then
                sbHTMLString.AppendLine("</Ul>")
            End If

            Response.Write(sbHTMLString.ToString())

        Catch ex As Exception
            ' objGenFun is created only inside the Catch, because the normal path never uses it.
            objGenFun = New GenFunction
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub


    ''' <summary>
    ''' Lists the procedure groups that InvestigationBLL.GetGroupwiseProcedures returns for a type
    ''' and search word. Each group becomes a link calling InsertProGroup with PGC_DESC and PG_CODE.
    ''' The list follows the same list-and-highlight pattern as the doctor search.
    ''' </summary>
    Private Sub GetGroupwiseProcedures(ByVal Type As String, Optional ByVal sWord As String = "")

        Dim objInvestigationBLL As New InvestigationBLL()
        Dim dt As New DataTable
        Dim objwords As New System.Text.StringBuilder
        Dim objGenFun As New GenFunction()
        Dim Description As String = String.Empty

        Try
            ' Single quotes are doubled before the word reaches the BLL and HighlightWord, just as
            ' in the doctor search.
            If sWord.Length > 0 Then
                sWord = sWord.Replace("'", "''")
            End If
            dt = objInvestigationBLL.GetGroupwiseProcedures(Type, sWord)
            ' Without matching rows, no list tags are produced and an empty string is written.
            If dt.Rows.Count > 0 Then
                objwords.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    ' Backslash-escaping the quotes in PGC_DESC keeps the description inside its
                    ' JavaScript string argument. The visible link text is the description with
                    ' the search word highlighted.
                    objwords.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertProGroup('" & dr("PGC_DESC").ToString.Replace("'", "\'") & "','" & dr("PG_CODE") & "');" & Chr(34) & ">" & GenFunction.HighlightWord(dr("PGC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
                objwords.AppendLine("</Ul>")
            End If
            Response.Write(objwords.ToString())

        Catch ex As Exception
            ' objGenFun is created at the start of this method, so the Catch can log through it
            ' directly.
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Lists food categories from IPConsultBLL.GetFoodCategory that match the search word. Each
    ''' category becomes a link calling InsertFoodCategory with FCC_DESC and FC_CODE. The list is
    ''' written only when rows are found.
    ''' </summary>
    Private Sub GetFoodCategory(Optional ByVal sWord As String = "")

        Dim objIPConsultBLL As New IPConsultBLL()
        Dim dt As New DataTable
        Dim objwords As New System.Text.StringBuilder
        Dim objGenFun As New GenFunction()
        Dim Description As String = String.Empty

        Try
            ' Single quotes are doubled before the lookup, and the same doubled word is then used
            ' for highlighting.
            If sWord.Length > 0 Then
                sWord = sWord.Replace("'", "''")
            End If
            dt = objIPConsultBLL.GetFoodCategory(sWord)
            If dt.Rows.Count > 0 Then
                objwords.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    ' FCC_DESC is quote-escaped for the onclick argument, while the link text is
                    ' the description with the search word highlighted.
                    objwords.AppendLine("<li><a href='javascript:void(0)' onclick=" & Chr(34) & "javascript:InsertFoodCategory('" & dr("FCC_DESC").ToString.Replace("'", "\'") & "','" & dr("FC_CODE") & "');" & Chr(34) & ">" & GenFunction.HighlightWord(dr("FCC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
                objwords.AppendLine("</Ul>")
            End If
            ' The list is written in one call after the loop finishes, so an error inside the loop
            ' sends no partial list.
            Response.Write(objwords.ToString())

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

End Class
