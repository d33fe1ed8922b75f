Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Net.Sockets

''' <summary>
''' Starts a copy of the built web root the README's way (start.sh: fastcgi-mono-server4 behind
''' nginx) on free loopback ports, in a folder whose name holds a space, with a database made from
''' the shipped schema.
''' </summary>
Public Class PageHost
    Implements IDisposable

    Private ReadOnly repository As String = AppContext.BaseDirectory
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), "viewpermissions " & Guid.NewGuid().ToString("N"))
    Private ReadOnly server As Process
    Public ReadOnly BaseUrl As String

    Public Sub New()
        While Not File.Exists(Path.Combine(repository, "App.slnx"))
            repository = Path.GetDirectoryName(repository)
        End While
        Dim web As String = Path.Combine(repository, "src")
        Directory.CreateDirectory(Path.Combine(root, "App_Data"))
        Directory.CreateDirectory(Path.Combine(root, "bin"))
        File.Copy(Path.Combine(web, "web.config"), Path.Combine(root, "web.config"))
        File.Copy(Path.Combine(web, "App_Data", "schema.sql"), Path.Combine(root, "App_Data", "schema.sql"))
        For Each file As String In Directory.GetFiles(Path.Combine(web, "bin"))
            IO.File.Copy(file, Path.Combine(root, "bin", Path.GetFileName(file)))
        Next

        Dim port As Integer = FreePort()
        BaseUrl = "http://127.0.0.1:" & port
        Dim start As New ProcessStartInfo("bash", {Path.Combine(repository, "start.sh"), root})
        start.Environment("PORT") = port.ToString()
        start.Environment("FASTCGI_PORT") = FreePort().ToString()
        server = Process.Start(start)
        Using client As New HttpClient()
            For attempt As Integer = 1 To 240
                Try
                    If client.GetAsync(BaseUrl & "/login.aspx").Result.IsSuccessStatusCode Then Return
                Catch ex As AggregateException
                End Try
                Threading.Thread.Sleep(500)
            Next
        End Using
        Throw New TimeoutException("The page did not start at " & BaseUrl)
    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>
    ''' Runs SQL on the page's database with the sqlite3 shell and returns what it prints.
    ''' </summary>
    Public Function Sql(statements As String) As String
        Dim shell As New ProcessStartInfo("sqlite3", {Path.Combine(root, "App_Data", "database.sqlite")}) With {
            .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using process As Process = Diagnostics.Process.Start(shell)
            process.StandardInput.Write(statements)
            process.StandardInput.Close()
            Sql = process.StandardOutput.ReadToEnd().Trim()
            process.WaitForExit()
        End Using
    End Function

    Public Sub Seed()
        Sql(File.ReadAllText(Path.Combine(repository, "tests", "seed.sql")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", {"-TERM", server.Id.ToString()}).WaitForExit()
        server.WaitForExit(10000)
        Directory.Delete(root, True)
    End Sub

End Class

''' <summary>
''' A browser's session: signs in through the sign-in stand-in, opens the page without following
''' redirects, and posts back with the hidden fields of the last page.
''' </summary>
Public Class Browser

    Public Const PagePath As String = "/admin/templates/viewpermissions.aspx"
    Public Const Admin As String = "UserID=admin&PasswordListTemplateID=1&PasswordList=Servers&ScreenResolution=1920x1080"

    Private ReadOnly client As HttpClient
    Public Response As HttpResponseMessage
    Public Html As String = ""

    Public Sub New(host As PageHost)
        client = New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False}) With {.BaseAddress = New Uri(host.BaseUrl)}
    End Sub

    Public ReadOnly Property Location As String
        Get
            Return Response.Headers.Location?.OriginalString
        End Get
    End Property

    Private Function Send(request As HttpRequestMessage) As Browser
        Response = client.SendAsync(request).Result
        Html = Response.Content.ReadAsStringAsync().Result
        Return Me
    End Function

    Public Function SignIn(Optional values As String = Admin) As Browser
        Return Send(New HttpRequestMessage(HttpMethod.Get, "/login.aspx?" & values))
    End Function

    Public Function Open() As Browser
        Return Send(New HttpRequestMessage(HttpMethod.Get, PagePath))
    End Function

    ''' <summary>
    ''' Posts the form back with an event target and argument; the layout box keeps its selected
    ''' value unless another is given.
    ''' </summary>
    Public Function PostBack(target As String, Optional argument As String = "", Optional layout As String = Nothing) As Browser
        Dim fields As New Dictionary(Of String, String)
        For Each field As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]+)"" id=""[^""]*"" value=""([^""]*)""")
            fields(field.Groups(1).Value) = WebUtility.HtmlDecode(field.Groups(2).Value)
        Next
        fields("__EVENTTARGET") = target
        fields("__EVENTARGUMENT") = argument
        fields("GridActionsComboBox") = If(layout, WebUtility.HtmlDecode(Regex.Match(Html, "<option value=""([^""]*)"" selected").Groups(1).Value))
        Return Send(New HttpRequestMessage(HttpMethod.Post, PagePath) With {.Content = New FormUrlEncodedContent(fields)})
    End Function

    ''' <summary>
    ''' The index of the grid row that shows that name.
    ''' </summary>
    Public Function RowIndex(name As String) As Integer
        For Each row As Match In Regex.Matches(Html, "<tr id=""RadGrid1_i(\d+)"">(.*?)</tr>", RegexOptions.Singleline)
            If row.Groups(2).Value.Contains(name) Then Return CInt(row.Groups(1).Value)
        Next
        Return -1
    End Function

    Public Function Row(name As String) As String
        Return Regex.Match(Html, "<tr id=""RadGrid1_i" & RowIndex(name) & """>(.*?)</tr>", RegexOptions.Singleline).Value
    End Function

    ''' <summary>
    ''' The nested row under that row, its white space collapsed.
    ''' </summary>
    Public Function NestedRow(name As String) As String
        Return Regex.Replace(Regex.Match(Html, "<tr id=""RadGrid1_n" & RowIndex(name) & """.*?</tr>", RegexOptions.Singleline).Value, "\s+", " ")
    End Function

    ''' <summary>
    ''' Clicks the row's menu item at that place, with the argument it was rendered with: 0 View,
    ''' 1 Modify, 2 Admin, 3 Mobile Access, 4 Local membership, 5 Active Directory membership,
    ''' 6 Remove.
    ''' </summary>
    Public Function ClickMenu(name As String, place As Integer) As Browser
        Dim target As String = "RadGrid1$i" & RowIndex(name) & "$RadMenu1"
        Dim argument As String = Regex.Match(WebUtility.HtmlDecode(Row(name)), "__doPostBack\('" & Regex.Escape(target) & "','(0:" & place & "\|.*?)'\)").Groups(1).Value
        Return PostBack(target, Regex.Unescape(argument))
    End Function

    ''' <summary>
    ''' "enabled", "disabled (tooltip)" or "hidden" for the row's menu item with that text.
    ''' </summary>
    Public Function MenuItem(name As String, text As String) As String
        For Each item As String In Row(name).Split("<li class=""rmItem"">")
            If item.Contains(">" & WebUtility.HtmlEncode(text) & "</span>") Then
                If item.StartsWith("<a ") Then Return "enabled"
                Return "disabled (" & WebUtility.HtmlDecode(Regex.Match(item, "title=""([^""]*)""").Groups(1).Value) & ")"
            End If
        Next
        Return "hidden"
    End Function

End Class
