Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Reflection
Imports System.Web
Imports System.Web.Services
Partial Public Class AjaxRequest : Inherits System.Web.UI.Page

#Region "INTERACTION CHECK"

    <WebMethod()>
    Public Shared Function GetDrugInteraction(ByVal druginteractionRequest As DrugDatabase.DrugInteractionRequest) As DrugDatabase.DrugInteractionResponseHtml
        Dim response As String
        Dim ajaxMessage As DrugDatabase.DrugInteractionHtml
        Dim RESPONSEmessage As DrugDatabase.DrugInteractionResponseHtml
        Dim gen As New GenFunction
        RESPONSEmessage = New DrugDatabase.DrugInteractionResponseHtml
        ajaxMessage = New DrugDatabase.DrugInteractionHtml
        Try
            ' Without a user code in the session, the exception goes to the catch below, so the
            ' caller gets the generic fetch error, not the "Session expired" text.
            If IsNothing(HttpContext.Current.Session.Item("UserCode")) Then
                Throw New Exception("Session expired")
            End If

            Dim serviceUrl As String = gen.GetConfiguration("DrugDatabase.Service")
            Dim authClientId As String = gen.GetConfiguration("DrugDatabase.AuthID")

            ' Only the auth ID is checked. A missing or empty value returns "Drug database not
            ' configured" even when a service URL is set.
            If Not String.IsNullOrEmpty(authClientId) Then
                Dim medBLL As New MedicineBLL
                druginteractionRequest.authorisationId = authClientId


                'Setting the Header for the API request

                Dim dictHeader As New Dictionary(Of String, String)
                dictHeader.Add("Content-Type", "application/json")

                'Mapping the DatabaseCodes for Drugs and Allergies

                If Not IsNothing(druginteractionRequest.genericCodes) AndAlso druginteractionRequest.genericCodes.Count > 0 Then
                    ' The client's generic codes are sent to the lookup as one comma-joined
                    ' string; for example, ["12","34"] becomes "12,34".
                    Dim drugDBCodes As DataTable = medBLL.GetDrugDbCode("generic", String.Join(",", druginteractionRequest.genericCodes), False)

                    If Not IsNothing(drugDBCodes) AndAlso drugDBCodes.Rows.Count > 0 Then
                        ' The first column of each returned row replaces the list. If the lookup
                        ' returns no rows, the codes the client sent are kept as they are.
                        druginteractionRequest.genericCodes = drugDBCodes.Rows.OfType(Of DataRow).Select(Function(x) x(0).ToString).ToList()
                    End If

                    'Populating the allergies of the patient
                    If Not IsNothing(druginteractionRequest.patientProfile) AndAlso Not String.IsNullOrEmpty(druginteractionRequest.patientProfile.patientId) Then
                        Dim allergyBll As New AllergiesBLL
                        Dim drugAllergyData As DataTable = allergyBll.GetDrugAllergy(druginteractionRequest.patientProfile.patientId)
                        If Not IsNothing(drugAllergyData) AndAlso drugAllergyData.Rows.Count > 0 Then
                            ' Any allergy codes in the request are replaced only when the patient
                            ' has recorded drug allergies. Otherwise the request's own list is
                            ' left alone.
                            druginteractionRequest.allergyCodes = drugAllergyData.Rows.OfType(Of DataRow).Select(Function(x) x("CODE").ToString.Trim()).ToList
                        End If
                    End If

                    'Populating the ICD codes
                    If Not IsNothing(druginteractionRequest.patientProfile) AndAlso Not IsNothing(druginteractionRequest.patientProfile.patientId) Then
                        Dim patientProfile As DrugDatabase.PatientProfile = druginteractionRequest.patientProfile
                        Dim icdData As DataTable = Nothing
                        Dim patientDiagnosisBll As New DiagnosisBLL
                        ' Diagnoses are loaded only for "OP" encounters. For any other type
                        ' icdData stays Nothing, and the request's icdCodes are not touched by
                        ' this step.
                        If patientProfile.encounterType = "OP" Then
                            ' CLng throws if encounterID is not numeric, and the catch then
                            ' returns the generic error message.
                            icdData = patientDiagnosisBll.LoadDiagnosis(patientProfile.patientId, CLng(patientProfile.encounterID), patientProfile.doctorCode, "")
                        End If

                        If Not IsNothing(icdData) AndAlso icdData.Rows.Count > 0 Then
                            ' A fresh list replaces whatever icdCodes the client sent, and is
                            ' built only when at least one diagnosis row exists.
                            druginteractionRequest.icdCodes = New List(Of DrugDatabase.IcdCode)()
                            For Each drow As DataRow In icdData.Select()
                                druginteractionRequest.icdCodes.Add(New DrugDatabase.IcdCode With {.icdCode = drow("ICD_CODE").ToString.Trim(), .icdCodeType = CStr(drow("ICD_VERSION"))})
                            Next
                        End If

                        Dim patientBll As New PatientBLL
                        ' icdData is reused here to hold the patient record rather than diagnoses.
                        icdData = patientBll.GetPatientById(patientProfile.patientId, "", "", "", "")
                        If Not IsNothing(icdData) AndAlso icdData.Rows.Count > 0 Then

                            ' Appending "" turns a null sex into an empty string. The CInt age
                            ' conversions below have no such guard, so a null age goes to the
                            ' catch.
                            patientProfile.gender = icdData.Rows(0)("PTC_SEX") & ""
                            patientProfile.monthAge = CInt(icdData.Rows(0)("PTN_MONTHAGE"))
                            patientProfile.yearAge = CInt(icdData.Rows(0)("PTN_YEARAGE"))
                            patientProfile.dayAge = CInt(icdData.Rows(0)("PTN_DAYAGE"))
                        End If

                        ' This clears only the local reference.
                        patientProfile = Nothing
                    End If

                    Dim jsonRequest As New System.Web.Script.Serialization.JavaScriptSerializer()
                    Dim requestString As String = jsonRequest.Serialize(druginteractionRequest)
                    ' The endpoint path is appended to the configured base URL. The response text
                    ' is used only when SendRequest reports success.
                    If gen.SendRequest(serviceUrl & "/v1/html/drug_interactions", requestString, "POST", response, dictHeader) Then
                        Dim ser As New System.Web.Script.Serialization.JavaScriptSerializer
                        ' The service's JSON is returned as deserialized, with no check of its
                        ' content.
                        RESPONSEmessage = ser.Deserialize(Of DrugDatabase.DrugInteractionResponseHtml)(response)
                        Return RESPONSEmessage
                    Else
                        'Creating an empty response with error message

                        ajaxMessage.html = "<b>Error occured while fetching drug interaction from drug database</b>"
                        RESPONSEmessage.data = ajaxMessage
                        Return RESPONSEmessage

                    End If
                Else
                    'Creating an empty response with error message
                    ajaxMessage.html = "<b>There is no drugs provided to check interaction.</b>"
                    ' This branch is taken when genericCodes is null or empty, before any allergy
                    ' or ICD lookup runs.
                    RESPONSEmessage.data = ajaxMessage
                    Return RESPONSEmessage

                End If
            Else
                'Creating an empty response with error message
                ajaxMessage.html = "<b>Drug database not configured</b>"
                RESPONSEmessage.data = ajaxMessage
                Return RESPONSEmessage

            End If

        Catch ex As Exception
            ' Every exception is logged with the method name and raw URL and then turned into the
            ' same HTML error message. Nothing is rethrown to the caller.
            gen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            'Creating an empty response with error message
            ajaxMessage.html = "<b>Error occured while fetching drug interaction from drug database</b>"
            RESPONSEmessage.data = ajaxMessage
            Return RESPONSEmessage
        End Try
    End Function
#End Region

End Class
