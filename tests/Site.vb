''' <summary>
''' Starts the site as start.sh does for the tests that go through it, and stops it after them.
''' </summary>
Public Class Site
    Implements IDisposable

    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))
    ReadOnly Host As Process = Process.Start(New ProcessStartInfo("bash", "start.sh") With {.WorkingDirectory = Root, .UseShellExecute = False})

    Public Sub New()
        For Tries As Integer = 1 To 90
            Try
                Dim Browser As New Browser
                Browser.Open("/default.aspx")
                If Browser.Url.AbsolutePath = "/default.aspx" Then Return
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(2000)
        Next
    End Sub

    ''' <summary>Changes one of the account's values in the database.</summary>
    Public Shared Sub SetAccount(Column As String, Value As Object)
        Dim Config As String = File.ReadAllText(Path.Combine(Root, "src", "web.config"))
        Using Connection As New SqlClient.SqlConnection(Regex.Match(Config, "connectionString=""([^""]*)""").Groups(1).Value)
            Connection.Open()
            Dim Command As New SqlClient.SqlCommand("UPDATE UserAccounts SET " & Column & " = @Value", Connection)
            Command.Parameters.AddWithValue("@Value", Value)
            Command.ExecuteNonQuery()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", Host.Id.ToString).WaitForExit()
        Host.WaitForExit()
    End Sub

End Class

<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class

''' <summary>
''' A browser's side of the site: keeps the session cookie, follows redirects and posts the form
''' back with the fields a browser would send.
''' </summary>
Public Class Browser

    ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False})
    Public Url As Uri, Html As String, Visited As New List(Of String)

    Public Sub Open(Path As String)
        Send(New Uri(New Uri("http://127.0.0.1:8088"), Path), Nothing)
    End Sub

    ''' <summary>Posts back for Target; Changes are name and value pairs, a value of Nothing leaves the field out.</summary>
    Public Sub PostBack(Target As String, ParamArray Changes() As String)
        Dim Fields As Dictionary(Of String, String) = Form()
        Fields("__EVENTTARGET") = Target
        For i As Integer = 0 To Changes.Length - 1 Step 2
            If Changes(i + 1) Is Nothing Then Fields.Remove(Changes(i)) Else Fields(Changes(i)) = Changes(i + 1)
        Next
        Send(Url, New FormUrlEncodedContent(Fields))
    End Sub

    Sub Send(Target As Uri, Content As HttpContent)
        Do
            Dim Response As HttpResponseMessage = Client.SendAsync(New HttpRequestMessage(If(Content Is Nothing, HttpMethod.Get, HttpMethod.Post), Target) With {.Content = Content}).Result
            Url = Target
            Visited.Add(Target.AbsolutePath)
            Html = Response.Content.ReadAsStringAsync().Result
            If Response.StatusCode <> Net.HttpStatusCode.Found Then Exit Do
            Target = New Uri(Target, Response.Headers.Location)
            Content = Nothing
        Loop
    End Sub

    ''' <summary>The fields that the form posts: enabled inputs, ticked boxes, selected options, text areas.</summary>
    Public Function Form() As Dictionary(Of String, String)
        Dim Fields As New Dictionary(Of String, String)
        For Each M As Match In Regex.Matches(Html, "<input ([^>]*)>")
            Dim Tag As String = M.Groups(1).Value
            If Tag.Contains("disabled") OrElse Regex.IsMatch(Tag, "type=""(checkbox|radio)""") And Not Tag.Contains("checked") Then Continue For
            Fields(Attribute(Tag, "name")) = If(Tag.Contains("value="), Attribute(Tag, "value"), "on")
        Next
        For Each M As Match In Regex.Matches(Html, "<select [^>]*name=""([^""]*)"".*?value=""([^""]*)""[^>]*selected", RegexOptions.Singleline)
            Fields(M.Groups(1).Value) = M.Groups(2).Value
        Next
        For Each M As Match In Regex.Matches(Html, "<textarea [^>]*name=""([^""]*)""[^>]*>\r?\n?(.*?)</textarea>", RegexOptions.Singleline)
            Fields(M.Groups(1).Value) = Net.WebUtility.HtmlDecode(M.Groups(2).Value)
        Next
        Return Fields
    End Function

    ''' <summary>The opening tag of the element with this ID.</summary>
    Public Function Tag(Id As String) As String
        Return Regex.Match(Html, "<[^>]* id=""" & Id & """[^>]*>").Value
    End Function

    ''' <summary>The lines of the passwords box.</summary>
    Public Function Passwords() As String()
        Return Form()("RandomPasswords").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Shared Function Attribute(Tag As String, Name As String) As String
        Return Net.WebUtility.HtmlDecode(Regex.Match(Tag, "\b" & Name & "=""([^""]*)""").Groups(1).Value)
    End Function

End Class
