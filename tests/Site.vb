' Drives the running site over HTTP as a browser does: keeps the session cookie, and posts a
' page's form back with every field it holds.
Public Class Site

    Public Const Prefix As String = "ctl00$DoctorContentPlaceHolder$"
    Private ReadOnly _client As HttpClient
    Public Address As Uri

    Public Sub New()
        Dim sUrl As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080")
        _client = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {
            .BaseAddress = New Uri(sUrl & "/"), .Timeout = TimeSpan.FromMinutes(2)}
    End Sub

    Public Shared Function SignedIn() As Site
        Dim oSite As New Site
        Dim sLogin As String = oSite.GetPage("Login.aspx")
        oSite.PostBack(sLogin, "", New Dictionary(Of String, String) From {{"txtHoCode", "H01"}, {"btnSignIn", "Sign in"}})
        Return oSite
    End Function

    Public Function GetPage(ByVal sPath As String) As String
        Return Read(_client.GetAsync(sPath).Result)
    End Function

    ' Posts the form of sHtml back to the page it came from, as __doPostBack(sTarget, sArgument)
    ' does; dctFields are the fields typed into, by their server IDs (or full names).
    Public Function PostBack(ByVal sHtml As String, ByVal sTarget As String, ByVal dctFields As Dictionary(Of String, String),
                             Optional ByVal sArgument As String = "") As String
        Dim dctForm As New Dictionary(Of String, String)
        For Each mInput As Match In Regex.Matches(sHtml, "<input\b[^>]*>")
            Dim mName As Match = Regex.Match(mInput.Value, "name\s*=\s*""([^""]*)""")
            If mName.Success AndAlso Not Regex.IsMatch(mInput.Value, "type=""(image|submit)""") Then
                dctForm(mName.Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(mInput.Value, "value=""([^""]*)""").Groups(1).Value)
            End If
        Next
        For Each kvField In dctFields
            dctForm(If(dctForm.ContainsKey(Prefix & kvField.Key), Prefix & kvField.Key, kvField.Key)) = kvField.Value
        Next
        dctForm("__EVENTTARGET") = If(sTarget = "", "", Prefix & sTarget)
        dctForm("__EVENTARGUMENT") = sArgument
        Dim sAction As String = WebUtility.HtmlDecode(Regex.Match(sHtml, "<form[^>]*action=""([^""]*)""").Groups(1).Value)
        Return Read(_client.PostAsync(New Uri(Address, sAction), New FormUrlEncodedContent(dctForm)).Result)
    End Function

    Private Function Read(ByVal oResponse As HttpResponseMessage) As String
        Address = oResponse.RequestMessage.RequestUri
        Return oResponse.Content.ReadAsStringAsync().Result
    End Function

    ' The value of a form field in a page, by its server ID.
    Public Shared Function FieldValue(ByVal sHtml As String, ByVal sID As String) As String
        Dim mInput As Match = Regex.Match(sHtml, "<input\b[^>]*id=""" & sID & """[^>]*>")
        Return WebUtility.HtmlDecode(Regex.Match(mInput.Value, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ' The patient numbers that the grid lists.
    Public Shared Function GridPatients(ByVal sHtml As String) As List(Of String)
        Return Regex.Matches(sHtml, "id=""hfPtNo""[^>]*value=""([^""]*)""").Select(Function(m) m.Groups(1).Value).ToList()
    End Function

End Class
