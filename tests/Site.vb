'Drives the started site as a browser does, and reads its database.
Public Class Site
    Public Const Root As String = "http://127.0.0.1:8080/"
    ''' <summary>
    ''' The src folder, four levels above the test output folder, holds web.config and the language
    ''' files.
    ''' </summary>
    Public Shared ReadOnly Src As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../src/"))
    ''' <summary>
    ''' The first connection string in the site's web.config, so Query reads the same database the
    ''' site writes.
    ''' </summary>
    Private Shared ReadOnly ConnectionString As String = XDocument.Load(Src & "web.config").Root.<connectionStrings>.<add>.First().@connectionString
    ''' <summary>
    ''' Each Site keeps its own cookies, which carry the sign-in; redirects are off so Open follows
    ''' them itself and records the final address.
    ''' </summary>
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})
    Public Url As String
    ''' <summary>
    ''' Url and Html hold the last page read; Post, Upload, Tag, Selected and Arg all work from
    ''' them.
    ''' </summary>
    Public Html As String

    Public Shared Function PageUrl(ByVal staffID As Integer, ByVal staffRoleID As Integer, ByVal invID As Integer, Optional ByVal query As String = "") As String
        Return Root & "Inventory/CountStockAndRequestOrder.aspx?LangID=1&StaffID=" & staffID & "&StaffRoleID=" & staffRoleID & "&InvenID=" & invID & query
    End Function

    'Reads the address (posting content when given) and follows the redirects.
    Public Function Open(ByVal address As String, Optional ByVal content As HttpContent = Nothing) As String
        Do
            Dim r As HttpResponseMessage = If(content Is Nothing, Client.GetAsync(address), Client.PostAsync(address, content)).Result
            ' Only 302 Found is followed; any other status, errors included, becomes the current
            ' page.
            If r.StatusCode <> HttpStatusCode.Found Then
                Url = address
                Html = r.Content.ReadAsStringAsync().Result
                Return Html
            End If
            ' Location may be relative, so it is resolved against the address just requested; the
            ' next request is a GET, as after a posted redirect.
            address = New Uri(New Uri(address), r.Headers.Location).ToString()
            content = Nothing
        Loop
    End Function

    Public Sub SignIn(ByVal staffID As Integer, ByVal password As String)
        Open(Root & "login.aspx")
        ' The login button is named as the click because Form leaves submit inputs out.
        Post("txtUser", staffID, "txtPassword", password, "btnLogin", "Sign in")
    End Sub

    'Posts the form of the page last read with these fields (name, value, ...) changed or added, as a click does.
    Public Function Post(ParamArray changes() As String) As String
        Return Open(FormAction(), Form(changes))
    End Function

    Public Function Upload(ByVal field As String, ByVal fileName As String, ByVal text As String, ByVal button As String) As String
        ' Form skips file inputs, so the file goes in as its own part, with field and file name
        ' quoted.
        Dim content As MultipartFormDataContent = Form({"__EVENTTARGET", button})
        content.Add(New StringContent(text), """" & field & """", """" & fileName & """")
        Return Open(FormAction(), content)
    End Function

    Private Function FormAction() As String
        Return New Uri(New Uri(Url), Attribute(Regex.Match(Html, "<form[^>]*>").Value, "action")).ToString()
    End Function

    Private Function Form(ByVal changes() As String) As MultipartFormDataContent
        Dim fields As New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input[^>]*>")
            Dim type As String = Attribute(m.Value, "type")
            ' Keeps named inputs with their current value, but not disabled ones, nor file, image
            ' or submit inputs, which are sent only when used.
            If Attribute(m.Value, "name") <> "" And Not m.Value.Contains("disabled=") And type <> "file" And type <> "image" And type <> "submit" Then fields(Attribute(m.Value, "name")) = Attribute(m.Value, "value")
        Next
        For Each m As Match In Regex.Matches(Html, "<select name=""([^""]+)""(.*?)</select>", RegexOptions.Singleline)
            Dim chosen As Match = Regex.Match(m.Groups(2).Value, "<option selected=""selected"" value=""([^""]*)""")
            ' A list with no selected option posts its first option, as a browser does.
            If Not chosen.Success Then chosen = Regex.Match(m.Groups(2).Value, "<option value=""([^""]*)""")
            fields(m.Groups(1).Value) = chosen.Groups(1).Value
        Next
        ' The changes come as name, value pairs and override or add to the fields read from the
        ' page.
        For i As Integer = 0 To changes.Length - 1 Step 2
            fields(changes(i)) = changes(i + 1)
        Next
        Dim content As New MultipartFormDataContent
        For Each f As KeyValuePair(Of String, String) In fields
            content.Add(New StringContent(f.Value), """" & f.Key & """")
        Next
        Return content
    End Function

    Private Shared Function Attribute(ByVal tag As String, ByVal name As String) As String
        ' The leading whitespace stops the name from matching the end of a longer attribute; a
        ' missing attribute gives an empty string.
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\s" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    'The start tag of the element with this id, and the value chosen in a list.
    Public Function Tag(ByVal id As String) As String
        Return Regex.Match(Html, "<[^>]*\sid=""" & id & """[^>]*>").Value
    End Function

    Public Function Selected(ByVal id As String) As String
        ' Looks from the element's id to the next </select> for the option marked selected; empty
        ' when none is.
        Return Regex.Match(Regex.Match(Html, "id=""" & id & """.*?</select>", RegexOptions.Singleline).Value, "selected=""selected"" value=""([^""]*)""").Groups(1).Value
    End Function

    Public Function Arg(ByVal name As String) As Integer
        ' The first number after the name in the current address; CInt throws when it is absent.
        Return CInt(Regex.Match(Url, "[?&]" & name & "=(\d+)").Groups(1).Value)
    End Function

    'Creates a document from the page of this staff and returns the id of the stock count document.
    Public Function CreateDocument(Optional ByVal staffID As Integer = 1, Optional ByVal staffRoleID As Integer = 1, Optional ByVal invID As Integer = 1) As Integer
        Open(PageUrl(staffID, staffRoleID, invID))
        Post("__EVENTTARGET", "btnCreateDocument")
        Return Arg("DocumentID")
    End Function

    Public Shared Function Query(ByVal sql As String, ByVal ParamArray values() As Object) As Object
        ' A new connection per call; values bind in order as @p0, @p1, and ExecuteScalar returns
        ' the first column of the first row.
        Using objCnn As New MySqlConnection(ConnectionString)
            objCnn.Open()
            Dim cmd As New MySqlCommand(sql, objCnn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Class
