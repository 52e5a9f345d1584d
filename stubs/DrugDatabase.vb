' Stand-in for the outside drug database service, which can't be had here. It answers the two
' requests that the page methods GetDrugInfo and GetDrugInteraction send (JSON, POST):
'   .../v1/html/drug_info          the information page of one drug of its own small list
'   .../v1/html/drug_interactions  the interactions among the drugs it is sent, with the
'                                  patient's allergies and diagnoses (ICD codes)
' A request without an authorisation id is refused (401) and one that names a drug it doesn't
' know is not found (404), as a service answers an error.
Imports System.Web.Script.Serialization

Namespace Stubs

    Public Class DrugDatabaseService
        Implements IHttpHandler

        Private Class Drug
            Public Name As String
            Public DrugClass As String
            Public Info As String
        End Class

        Private Shared ReadOnly Drugs As New Dictionary(Of String, Drug) From {
            {"DB-WARF", New Drug With {.Name = "Warfarin", .DrugClass = "ANTICOAGULANT", .Info = "Oral anticoagulant. Monitor the INR."}},
            {"DB-ASPI", New Drug With {.Name = "Aspirin", .DrugClass = "NSAID", .Info = "Antiplatelet and analgesic."}},
            {"DB-IBUP", New Drug With {.Name = "Ibuprofen", .DrugClass = "NSAID", .Info = "Non-steroidal anti-inflammatory analgesic."}},
            {"DB-PARA", New Drug With {.Name = "Paracetamol", .DrugClass = "ANALGESIC", .Info = "Analgesic and antipyretic."}},
            {"DB-AMOX", New Drug With {.Name = "Amoxicillin", .DrugClass = "PENICILLIN", .Info = "Penicillin antibiotic."}},
            {"DB-CLAR", New Drug With {.Name = "Clarithromycin", .DrugClass = "MACROLIDE", .Info = "Macrolide antibiotic."}},
            {"DB-SIMV", New Drug With {.Name = "Simvastatin", .DrugClass = "STATIN", .Info = "Lowers cholesterol."}}}

        ' Pairs of drugs (codes in order) that interact: severity and effect.
        Private Shared ReadOnly Interactions As New Dictionary(Of String, String()) From {
            {"DB-ASPI|DB-WARF", {"Major", "Raised risk of bleeding."}},
            {"DB-IBUP|DB-WARF", {"Major", "Raised risk of bleeding."}},
            {"DB-ASPI|DB-IBUP", {"Moderate", "Ibuprofen may lessen the antiplatelet effect of aspirin."}},
            {"DB-CLAR|DB-SIMV", {"Major", "Raised simvastatin levels: risk of myopathy."}},
            {"DB-CLAR|DB-WARF", {"Moderate", "Raised INR."}}}

        ' Drug classes that a diagnosis (ICD code prefix) contraindicates.
        Private Shared ReadOnly Contraindications As New Dictionary(Of String, String) From {
            {"K25", "NSAID"}, {"K26", "NSAID"}, {"I63", "ANTICOAGULANT"}}

        Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
            Get
                Return True
            End Get
        End Property

        Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
            Dim js As New JavaScriptSerializer
            Dim body As String
            Using reader As New IO.StreamReader(context.Request.InputStream)
                body = reader.ReadToEnd()
            End Using
            Dim request As Dictionary(Of String, Object) = js.Deserialize(Of Dictionary(Of String, Object))(If(body = "", "{}", body))
            context.Response.ContentType = "application/json"
            If Not request.ContainsKey("authorisationId") OrElse String.IsNullOrEmpty(CStr(request("authorisationId"))) Then
                context.Response.StatusCode = 401
                Return
            End If
            Select Case context.Request.PathInfo
                Case "/v1/html/drug_info"
                    Dim code As String = CStr(If(request.ContainsKey("requestId"), request("requestId"), ""))
                    If Not Drugs.ContainsKey(code) Then
                        context.Response.StatusCode = 404
                        Return
                    End If
                    Dim d As Drug = Drugs(code)
                    context.Response.Write(js.Serialize(New With {.data = "<h3>" & HttpUtility.HtmlEncode(d.Name) & "</h3><p>" & HttpUtility.HtmlEncode(d.Info) & "</p>"}))
                Case "/v1/html/drug_interactions"
                    If Codes(request, "genericCodes").Any(Function(c) Not Drugs.ContainsKey(c)) Then
                        context.Response.StatusCode = 404
                        Return
                    End If
                    context.Response.Write(js.Serialize(New With {.data = New With {.html = InteractionsHtml(request)}}))
                Case Else
                    context.Response.StatusCode = 404
            End Select
        End Sub

        Private Shared Function Codes(ByVal request As Dictionary(Of String, Object), ByVal key As String) As List(Of String)
            Dim list As New List(Of String)
            If request.ContainsKey(key) AndAlso request(key) IsNot Nothing Then
                For Each item As Object In CType(request(key), ArrayList)
                    If TypeOf item Is Dictionary(Of String, Object) Then item = CType(item, Dictionary(Of String, Object))("icdCode")
                    list.Add(CStr(item).Trim().ToUpper())
                Next
            End If
            Return list
        End Function

        ''' <summary>A table of what the drugs sent do to each other and to the patient's allergies and diagnoses.</summary>
        Private Shared Function InteractionsHtml(ByVal request As Dictionary(Of String, Object)) As String
            Dim drugCodes As List(Of String) = Codes(request, "genericCodes").Distinct().OrderBy(Function(c) c).ToList()
            Dim allergies As List(Of String) = Codes(request, "allergyCodes")
            Dim icds As List(Of String) = Codes(request, "icdCodes")
            Dim rows As New Text.StringBuilder
            For i As Integer = 0 To drugCodes.Count - 1
                Dim d As Drug = Drugs(drugCodes(i))
                For j As Integer = i + 1 To drugCodes.Count - 1
                    Dim found As String() = Nothing
                    If Interactions.TryGetValue(drugCodes(i) & "|" & drugCodes(j), found) Then
                        rows.Append(Row(d.Name & " + " & Drugs(drugCodes(j)).Name, found(0), found(1)))
                    End If
                Next
                If allergies.Contains(drugCodes(i)) OrElse allergies.Contains(d.DrugClass) Then
                    rows.Append(Row(d.Name, "Allergy", "The patient is allergic to " & d.DrugClass.ToLower() & "."))
                End If
                For Each icd As String In icds
                    For Each c In Contraindications
                        If icd.StartsWith(c.Key) AndAlso c.Value = d.DrugClass Then rows.Append(Row(d.Name, "Contraindicated", "Diagnosis " & icd & "."))
                    Next
                Next
            Next
            If rows.Length = 0 Then Return "<b>No interactions found.</b>"
            Return "<table class='DrugInteraction'><tr><th>Drugs</th><th>Severity</th><th>Effect</th></tr>" & rows.ToString() & "</table>"
        End Function

        Private Shared Function Row(ByVal drugs As String, ByVal severity As String, ByVal effect As String) As String
            Return "<tr><td>" & HttpUtility.HtmlEncode(drugs) & "</td><td>" & severity & "</td><td>" & HttpUtility.HtmlEncode(effect) & "</td></tr>"
        End Function

    End Class

End Namespace
