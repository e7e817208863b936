Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' Starts ./serve.sh on free loopback ports once for all tests, waits for the first page to answer
''' and ends the servers afterwards.
''' </summary>
Public Class Site
    Implements IDisposable

    Public Shared ReadOnly Root As String = FindRoot(AppContext.BaseDirectory)
    Public ReadOnly BaseUrl As String
    Private ReadOnly server As Process

    Public Sub New()
        Dim listeners = {New TcpListener(IPAddress.Loopback, 0), New TcpListener(IPAddress.Loopback, 0)}
        For Each listener In listeners : listener.Start() : Next
        Dim ports = listeners.Select(Function(l) CType(l.LocalEndpoint, IPEndPoint).Port).ToArray()
        For Each listener In listeners : listener.Stop() : Next

        Dim start As New ProcessStartInfo("bash", "serve.sh") With {.WorkingDirectory = Root}
        start.Environment("PORT") = ports(0).ToString()
        start.Environment("FASTCGI_PORT") = ports(1).ToString()
        server = Process.Start(start)
        BaseUrl = "http://127.0.0.1:" & ports(0)

        Dim deadline = DateTime.UtcNow.AddMinutes(2)
        Using http As New HttpClient()
            Do
                Try
                    If http.GetAsync(BaseUrl & "/postalGuidedom2/src/WebForm1.aspx").Result.IsSuccessStatusCode Then Return
                Catch ex As AggregateException
                End Try
                If server.HasExited OrElse DateTime.UtcNow > deadline Then
                    Dispose()
                    Throw New InvalidOperationException("serve.sh did not answer at " & BaseUrl)
                End If
                Threading.Thread.Sleep(500)
            Loop
        End Using
    End Sub

    Private Shared Function FindRoot(folder As String) As String
        Do Until File.Exists(Path.Combine(folder, "serve.sh"))
            folder = Path.GetDirectoryName(folder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return folder
    End Function

    ''' <summary>SIGTERM lets serve.sh stop both servers and remove its files.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If server.HasExited Then Return
        Process.Start("kill", server.Id.ToString()).WaitForExit()
        If Not server.WaitForExit(20000) Then server.Kill(True)
    End Sub
End Class

<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class

''' <summary>
''' Does what a browser does with one page: GET it, then POST its form back with the hidden fields,
''' the text boxes and the chosen prefecture as they stand, and what the user changed.
''' </summary>
Public Class FormClient
    Private ReadOnly http As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()})
    Private ReadOnly url As String
    Public Html As String

    Public Sub New(site As Site, path As String)
        url = site.BaseUrl & path
        Html = Read(http.GetAsync(url).Result)
    End Sub

    ''' <summary>
    ''' Reads the text in the charset that the response names, as a browser must where no markup
    ''' names one; without it a browser falls back on a single-byte charset.
    ''' </summary>
    Private Shared Function Read(response As HttpResponseMessage) As String
        Dim charset = If(response.Content.Headers.ContentType.CharSet, "iso-8859-1")
        Return Text.Encoding.GetEncoding(charset).GetString(response.Content.ReadAsByteArrayAsync().Result)
    End Function

    ''' <summary>Posts the form with these name and value pairs over the page's own fields.</summary>
    Public Function Post(ParamArray pairs As String()) As String
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input type=""(hidden|text)""[^>]*>")
            form(Attribute(input.Value, "name")) = Attribute(input.Value, "value")
        Next
        Dim chosen = Regex.Match(Html, "<option selected=""selected"" value=""([^""]*)""")
        If chosen.Success Then form("DropDownList1") = WebUtility.HtmlDecode(chosen.Groups(1).Value)
        For i = 0 To pairs.Length - 1 Step 2
            form(pairs(i)) = pairs(i + 1)
        Next
        Html = Read(http.PostAsync(url, New FormUrlEncodedContent(form)).Result)
        Return Html
    End Function

    Private Shared Function Attribute(tag As String, name As String) As String
        Return WebUtility.HtmlDecode(Regex.Match(tag, "\b" & name & "=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The prefecture list's postback.</summary>
    Public Function Choose(prefecture As String) As String
        Return Post("__EVENTTARGET", "DropDownList1", "DropDownList1", prefecture)
    End Function

    ''' <summary>Picks the prefecture, fills in city and town and presses 検索.</summary>
    Public Function Search(prefecture As String, city As String, Optional town As String = "") As String
        Choose(prefecture)
        Return Post("TextBox1", city, "Textbox2", town, "Button1", "検索")
    End Function

    ''' <summary>Follows the grid pager's link to the next page.</summary>
    Public Function NextPage() As String
        Return Post("__EVENTTARGET", Regex.Match(Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">&gt;<").Groups(1).Value)
    End Function

    Public Function SearchEnabled() As Boolean
        Return Not Regex.IsMatch(Html, "<input type=""submit"" name=""Button1""[^>]*disabled")
    End Function

    ''' <summary>The text of a label of the page.</summary>
    Public Function Label(id As String) As String
        Return Regex.Match(Html, "<span id=""" & id & """>(.*?)</span>").Groups(1).Value
    End Function

    ''' <summary>The grid's data rows, each as "town code"; the header, footer and pager are left out.</summary>
    Public Function Rows() As String()
        Return Regex.Matches(Html, "<td>([^<&]+)</td><td[^>]*>([^<]*)</td>").
            Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value).Skip(1).ToArray()
    End Function

    ''' <summary>The grid footer's page number, or Nothing where the grid has no footer.</summary>
    Public Function Footer() As String
        Dim cell = Regex.Match(Html, "<td>&nbsp;</td><td style=""text-align:right;"">([^<]*)</td>")
        Return If(cell.Success, cell.Groups(1).Value, Nothing)
    End Function
End Class
