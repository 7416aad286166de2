Imports System.IO
Imports System.Net.Http
Imports System.Net.Sockets
Imports System.Data.SQLite
Imports Xunit

''' <summary>
''' A copy of the built site, served by start.sh on loopback ports of its own, with its own
''' database files and a web.config that sets PassiveNode and maps the test-only SessionHandler.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' A fresh random temporary folder, so the three sites never share files.
    ''' </summary>
    Private ReadOnly Root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly Server As Process
    ''' <summary>
    ''' No redirects, so tests can read Location; no cookie store, so each request carries only the
    ''' Cookie header a test adds and nothing leaks between tests.
    ''' </summary>
    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.AllowAutoRedirect = False, .UseCookies = False})

    Public Sub New(passiveNode As String)
        ' The site's source sits two folders above the test output folder.
        Dim source As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "src"))
        For Each file As String In Directory.GetFiles(source, "*", SearchOption.AllDirectories)
            Dim relative As String = file.Substring(source.Length + 1)
            ' Build output and any database files are not copied; Reset makes the databases from
            ' Schema.sql.
            If relative.StartsWith("obj") OrElse relative.EndsWith(".db") Then Continue For
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Root, relative)))
            System.IO.File.Copy(file, Path.Combine(Root, relative))
        Next
        ' The web.config entry added below names the type "SessionHandler, Tests", so the test
        ' assembly must be in bin under that name.
        System.IO.File.Copy(GetType(Site).Assembly.Location, Path.Combine(Root, "bin", "Tests.dll"))
        Dim config As String = Path.Combine(Root, "web.config")
        ' Both replacements need this exact text in web.config; if it is absent, nothing is
        ' changed and the site keeps its own PassiveNode value or lacks session.axd.
        System.IO.File.WriteAllText(config, System.IO.File.ReadAllText(config).
            Replace("key=""PassiveNode"" value=""false""", "key=""PassiveNode"" value=""" & passiveNode & """").
            Replace("<httpHandlers>", "<httpHandlers><add verb=""*"" path=""session.axd"" type=""SessionHandler, Tests"" />"))
        ' The databases must exist before the server starts serving.
        Reset()

        ' Port 0 makes the system choose a free port; the listener is stopped at once so start.sh
        ' can bind that port.
        Dim listener As New TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Client.BaseAddress = New Uri("http://127.0.0.1:" & port)
        Dim start As New ProcessStartInfo("sh", """" & Path.Combine(source, "..", "start.sh") & """ " & port) With {.UseShellExecute = False}
        start.EnvironmentVariables("SITE_DIR") = Root
        Server = Process.Start(start)
    End Sub

    ''' <summary>Waits until the site answers, at most two minutes.</summary>
    Public Sub WaitUntilServing()
        ' Polls every half second until the deadline.
        Dim deadline As DateTime = DateTime.Now.AddMinutes(2)
        Do
            Try
                ' session.axd is the probe; a refused connection surfaces from Result as an
                ' AggregateException and is ignored until the deadline.
                If Client.GetAsync("/session.axd").Result.IsSuccessStatusCode Then Return
            Catch ex As AggregateException
            End Try
            Threading.Thread.Sleep(500)
        Loop While DateTime.Now < deadline
        Throw New TimeoutException("The site did not answer at " & Client.BaseAddress.ToString())
    End Sub

    ''' <summary>Makes both database files anew from the schema.</summary>
    Public Sub Reset()
        For Each db As String In {"Database.db", "HighAvailability.db"}
            ' Deleting a missing file does not throw, so the first Reset works; the open in Query
            ' then makes an empty file for the schema.
            System.IO.File.Delete(Path.Combine(Root, "App_Data", db))
            Query(db, System.IO.File.ReadAllText(Path.Combine(Root, "App_Data", "Schema.sql")))
        Next
    End Sub

    ''' <summary>Runs SQL with positional values on one of the site's database files and returns its rows.</summary>
    Public Function Query(db As String, sql As String, ParamArray values As Object()) As List(Of Object())
        Dim rows As New List(Of Object())
        Using conn As New SQLiteConnection("Data Source=" & Path.Combine(Root, "App_Data", db)), cmd As New SQLiteCommand(sql, conn)
            For Each value As Object In values
                ' Unnamed parameters bind to the "?" marks in the order given.
                cmd.Parameters.AddWithValue(Nothing, value)
            Next
            conn.Open()
            Using reader As SQLiteDataReader = cmd.ExecuteReader()
                Do While reader.Read()
                    ' A VB array bound is the last index, so this has FieldCount slots.
                    Dim row(reader.FieldCount - 1) As Object
                    reader.GetValues(row)
                    rows.Add(row)
                Loop
            End Using
        End Using
        Return rows
    End Function

    Public Function Send(request As HttpRequestMessage) As HttpResponseMessage
        ' Blocks until the response arrives.
        Return Client.SendAsync(request).Result
    End Function

    Public Function GetPage(path As String, Optional cookie As String = Nothing) As HttpResponseMessage
        Dim request As New HttpRequestMessage(HttpMethod.Get, path)
        If cookie IsNot Nothing Then request.Headers.Add("Cookie", cookie)
        Return Send(request)
    End Function

    ''' <summary>Sets session and application values as the sign-in would, and returns the session's cookie.</summary>
    Public Function SignIn(query As String) As String
        ' Called without a cookie, session.axd starts a new session, and its first Set-Cookie
        ' supplies the name=value part; GetValues throws if no cookie is set.
        Return GetPage("/session.axd?" & query).Headers.GetValues("Set-Cookie").First().Split(";"c)(0)
    End Function

    Public Shared Function Body(response As HttpResponseMessage) As String
        Return response.Content.ReadAsStringAsync().Result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' start.sh ends its servers on TERM.
        Process.Start("kill", Server.Id.ToString()).WaitForExit()
        Server.WaitForExit(10000)
        Directory.Delete(Root, True)
    End Sub

End Class

''' <summary>
''' The sites of the tests, one for each PassiveNode value, started together at once.
''' </summary>
Public Class Sites
    Implements IDisposable

    Private ReadOnly All As New Dictionary(Of String, Site)

    Public Sub New()
        ' "false" audits to the main database, "true" is passive, and "active" checks a value
        ' other than both.
        For Each passiveNode As String In {"false", "true", "active"}
            All(passiveNode) = New Site(passiveNode)
        Next
        ' All three servers are started before any is waited on, so they start up side by side.
        For Each site As Site In All.Values
            site.WaitUntilServing()
        Next
    End Sub

    Default Public ReadOnly Property Item(passiveNode As String) As Site
        Get
            Return All(passiveNode)
        End Get
    End Property

    Public Sub Reset()
        For Each site As Site In All.Values
            site.Reset()
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each site As Site In All.Values
            site.Dispose()
        Next
    End Sub

End Class

''' <summary>
''' xUnit builds Sites once for every class in the "Sites" collection and disposes it after the last
''' of them.
''' </summary>
<CollectionDefinition("Sites")>
Public Class SitesCollection
    Implements ICollectionFixture(Of Sites)
End Class
