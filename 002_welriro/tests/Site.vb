Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>
''' Starts a copy of the site with start.sh on free ports and uses it as a browser would: it keeps
''' the session cookie, follows redirects and posts a page's form back with its current fields.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' A fresh random folder per Site, so each test class runs its own copy and database side by
    ''' side.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "welriro-" & Path.GetRandomFileName())
    ''' <summary>
    ''' The last page received. Post reads the form to send from it, and a failed request leaves the
    ''' previous page in place.
    ''' </summary>
    Public Html As String
    Private Url As Uri
    Private Host As Process
    ''' <summary>
    ''' The container keeps the session cookie between requests. Automatic redirects are off so that
    ''' Send can repair the Location header itself.
    ''' </summary>
    Private Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer, .AllowAutoRedirect = False})

    Public Sub New()
        Dim Top As String = AppDomain.CurrentDomain.BaseDirectory
        ' Walks up from the test binaries to the folder holding start.sh. The trailing slash is
        ' trimmed first so each step drops a whole folder: /r/t/bin/ becomes /r/t/bin, then /r/t.
        Do Until File.Exists(Path.Combine(Top, "start.sh"))
            Top = Path.GetDirectoryName(Top.TrimEnd("/"c))
        Loop
        Run("cp", "-r", Path.Combine(Top, "002_welriro", "src"), Folder)
        ' Drops build leftovers and the copied database, so the copy does not run on the source
        ' folder's database.
        Run("rm", "-rf", Path.Combine(Folder, "obj"), Path.Combine(Folder, "App_Data", "welriro.db"))
        ' Test pages such as Admin.aspx go into the site root, and the test assembly goes into bin
        ' so that their code-behind classes load.
        For Each TestFile As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.aspx")
            File.Copy(TestFile, Path.Combine(Folder, Path.GetFileName(TestFile)))
        Next
        File.Copy(GetType(Site).Assembly.Location, Path.Combine(Folder, "bin", "welriro.Tests.dll"))
        ' start.sh gets the folder and one free port as arguments, and a second free port in
        ' FCGI_PORT.
        Dim Start As New ProcessStartInfo("bash", "start.sh """ & Folder & """ " & FreePort()) With {.UseShellExecute = False, .WorkingDirectory = Top, .RedirectStandardOutput = True}
        Start.EnvironmentVariables("FCGI_PORT") = FreePort().ToString
        Host = Process.Start(Start)
        ' Takes the last space-separated word of the first line start.sh prints as the site's base
        ' address.
        Url = New Uri(Host.StandardOutput.ReadLine().Split(" "c).Last)
        Dim Deadline As Date = Now.AddSeconds(90)
        Do
            Try
                [Get]("RegSoft.aspx")
                Exit Do
            Catch ex As Exception When Now < Deadline
                Threading.Thread.Sleep(500)
            End Try
        Loop
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the system pick a free port. Stopping the listener releases it, so the site
        ' is only likely to find it still free.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        FreePort = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
    End Function

    Private Shared Sub Run(ByVal Program As String, ParamArray Args() As String)
        Dim P As Process = Process.Start(New ProcessStartInfo(Program, String.Join(" ", Args.Select(Function(A) """" & A & """"))) With {.UseShellExecute = False})
        P.WaitForExit()
    End Sub

    ''' <summary>Runs SQL on the copy's database with sqlite3 and returns what it prints.</summary>
    Public Function Sql(ByVal Statement As String) As String
        Dim Start As New ProcessStartInfo("sqlite3", """" & Path.Combine(Folder, "App_Data", "welriro.db") & """") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Dim P As Process = Process.Start(Start)
        ' The statement goes in on standard input, so several semicolon-separated statements run
        ' in one call. Output is read fully before WaitForExit so that a full pipe cannot stall
        ' the process.
        P.StandardInput.Write(Statement)
        P.StandardInput.Close()
        Sql = P.StandardOutput.ReadToEnd().Trim
        P.WaitForExit()
    End Function

    Public Function [Get](ByVal Page As String) As String
        Return Send(New HttpRequestMessage(HttpMethod.Get, New Uri(Url, Page)))
    End Function

    ''' <summary>
    ''' Posts the current page's form with the values its fields hold, as a browser would, changed
    ''' by the given name and value pairs; a button's name and value in them clicks it.
    ''' </summary>
    Public Function Post(ParamArray Changes() As String) As String
        Dim Fields As New Dictionary(Of String, String)
        For Each Field As Match In Regex.Matches(Html, "<(input|select|textarea)\b([^>]*)>(.*?)</\1>|<input\b([^>]*)>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim Attributes As String = Field.Groups(2).Value & Field.Groups(4).Value
            Dim Type As String = Attr(Attributes, "type")
            ' Unnamed fields, disabled fields and buttons are left out, as a browser would; the
            ' clicked button comes in through Changes.
            If Attr(Attributes, "name") Is Nothing OrElse Attributes.Contains(" disabled") OrElse Type = "submit" OrElse Type = "image" Then Continue For
            If (Type = "checkbox" OrElse Type = "radio") AndAlso Not Attributes.Contains("checked") Then Continue For
            Dim Value As String = Attr(Attributes, "value")
            If Field.Groups(1).Value = "select" Then
                Dim Options As MatchCollection = Regex.Matches(Field.Groups(3).Value, "<option([^>]*)>")
                Dim Chosen = Options.Cast(Of Match).FirstOrDefault(Function(O) O.Groups(1).Value.Contains("selected"))
                ' As in a browser, a dropdown with no selected option sends its first option,
                ' while a list box, which carries a size attribute, sends nothing.
                If Chosen Is Nothing AndAlso Options.Count > 0 AndAlso Attr(Attributes, "size") Is Nothing Then Chosen = Options(0)
                If Chosen Is Nothing Then Continue For
                Value = Attr(Chosen.Groups(1).Value, "value")
            ElseIf Field.Groups(1).Value = "textarea" Then
                Value = WebUtility.HtmlDecode(Field.Groups(3).Value)
            End If
            Fields(Attr(Attributes, "name")) = If(Value, "")
        Next
        ' Changes are name and value pairs applied after the scraped fields, so they override
        ' them. An odd count leaves the last name without a value and throws.
        For I As Integer = 0 To Changes.Length - 1 Step 2
            Fields(Changes(I)) = Changes(I + 1)
        Next
        Dim Action As String = Attr(Regex.Match(Html, "<form\b([^>]*)>").Groups(1).Value, "action")
        Dim Request As New HttpRequestMessage(HttpMethod.Post, New Uri(Url, Action))
        Request.Content = New FormUrlEncodedContent(Fields)
        Return Send(Request)
    End Function

    ''' <summary>Posts back as the page's script does for an AutoPostBack list or a link button.</summary>
    Public Function PostBack(ByVal Target As String, ByVal Argument As String, ParamArray Changes() As String) As String
        ' Target and argument go first, so a later pair in Changes can set the list's new value.
        Return Post({"__EVENTTARGET", Target, "__EVENTARGUMENT", Argument}.Concat(Changes).ToArray)
    End Function

    Private Shared Function Attr(ByVal Attributes As String, ByVal Name As String) As String
        Dim Found As Match = Regex.Match(Attributes, "\b" & Name & "=""([^""]*)""", RegexOptions.IgnoreCase)
        If Found.Success Then Return WebUtility.HtmlDecode(Found.Groups(1).Value)
        Return Nothing
    End Function

    Private Function Send(ByVal Request As HttpRequestMessage) As String
        Dim Response As HttpResponseMessage = Client.SendAsync(Request).Result
        ' Recorded before the redirect check, so a relative Location resolves against this
        ' request.
        Url = Request.RequestUri
        If Response.StatusCode = HttpStatusCode.Found Then
            ' The site sends Chinese text in Location as raw UTF-8, which browsers read as such; Mono
            ' hands it back read as Latin-1 and percent-escaped.
            Dim Location As String = Uri.UnescapeDataString(Response.Headers.GetValues("Location").First)
            ' Each UTF-8 byte came back as one Latin-1 character, so Latin-1 GetBytes recovers the
            ' bytes and UTF8 decodes them into the original text.
            Location = Text.Encoding.UTF8.GetString(Text.Encoding.GetEncoding("ISO-8859-1").GetBytes(Location))
            ' The redirect is followed as a GET, as browsers do after a posted form.
            Return [Get](New Uri(Url, Location).AbsoluteUri)
        End If
        Response.EnsureSuccessStatusCode()
        Html = Response.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("kill", Host.Id.ToString)
        Host.WaitForExit()
        Run("rm", "-rf", Folder)
    End Sub
End Class
