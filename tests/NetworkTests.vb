Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Threading
Imports CyvoTo
Imports Xunit

''' <summary>
''' Starts the Hanzi stand-in (stubs/HanziServer) on a free loopback port, serving files from Folder.
''' </summary>
Public Class HanziServerFixture
    Implements IDisposable
    ''' <summary>
    ''' Each fixture gets its own fresh folder, which the server serves for GET requests.
    ''' </summary>
    Public ReadOnly Folder As String = NewTempDir()
    Public ReadOnly Url As String
    ''' <summary>
    ''' A port that was free when probed but that nothing listens on, so requests to it fail to
    ''' connect.
    ''' </summary>
    Public ReadOnly ClosedUrl As String = "http://127.0.0.1:" & FreePort() & "/"
    Private ReadOnly Server As Process

    Public Sub New()
        ' The server is built next to the tests and run under mono with the port and the folder as
        ' arguments.
        Dim exe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../stubs/HanziServer/bin/Debug/net48/HanziServer.exe")
        Dim port As Integer = FreePort()
        Server = Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & port & " """ & Folder & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Reading the first output line waits until the server reports it is listening, so no test
        ' sends a request before then.
        Server.StandardOutput.ReadLine()
        Url = "http://127.0.0.1:" & port & "/"
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the system choose a free loopback port. The listener is stopped
    ''' again, so the number is only free as of the probe.
    ''' </summary>
    Shared Function FreePort() As Integer
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        FreePort = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills the server process once every test of the class is done.
        Server.Kill()
    End Sub
End Class

''' <summary>
''' All tests here share one server process through the class fixture.
''' </summary>
Public Class NetworkTests
    Implements IClassFixture(Of HanziServerFixture)
    Private ReadOnly Fx As HanziServerFixture
    Private ReadOnly AppDir As String = AppDomain.CurrentDomain.BaseDirectory

    Public Sub New(fx As HanziServerFixture)
        Me.Fx = fx
    End Sub

    ''' <summary>
    ''' Sorts by character and appends each path's count of M commands. For example, "M 1 2 Z M 3 4"
    ''' splits into three pieces, giving 2.
    ''' </summary>
    Private Shared Function Strokes(ByVal got As IEnumerable(Of Hanzi)) As String
        Return String.Join(" ", got.OrderBy(Function(z) z.Han).Select(Function(z) z.Han & (z.Path.Split("M"c).Length - 1)))
    End Function

    <Fact>
    Sub GetChFetchesCachesAndFollowsAnId()
        ' The cache folder is removed so the first fetch must go to the server.
        If Directory.Exists(AppDir & "SplitLib") Then Directory.Delete(AppDir & "SplitLib", True)
        Dim fetch As New GetCh With {.Server = Fx.Url, .HanA = "永字"}
        Dim got As New ConcurrentQueue(Of Hanzi)
        Dim status As New ConcurrentQueue(Of String)
        AddHandler fetch.ReCh, AddressOf got.Enqueue
        AddHandler fetch.ReSta, AddressOf status.Enqueue
        ' Ch fetches each character of HanA. The wait needs both ReCh events and the cache file of
        ' the last character before anything is compared.
        fetch.Ch()
        Assert.True(WaitFor(Function() got.Count = 2 AndAlso File.Exists(AppDir & "SplitLib/字.Han")))
        Assert.Equal("字6 永5", Strokes(got))
        Assert.Contains("笔画拆解全部结束", status)

        ' The second GetCh points at the closed port, so both characters can only come from the
        ' SplitLib files written above.
        Dim cached As New GetCh With {.Server = Fx.ClosedUrl, .HanA = "永字"}
        Dim fromCache As New ConcurrentQueue(Of Hanzi)
        AddHandler cached.ReCh, AddressOf fromCache.Enqueue
        Thread.Sleep(500)
        cached.r()
        Assert.True(WaitFor(Function() fromCache.Count = 2))
        Assert.Equal(Strokes(got), Strokes(fromCache))

        ' With Cid set and no HanA, run follows that character until Cid becomes 0. After a few
        ' seconds the test clears Cid, expects the thread to end within five seconds, and expects
        ' exactly one ReCh.
        Dim follow As New GetCh With {.Server = Fx.Url, .Cid = AscW("水")}
        Dim followed As New ConcurrentQueue(Of Hanzi)
        AddHandler follow.ReCh, AddressOf followed.Enqueue
        Dim th As New Thread(AddressOf follow.run) With {.IsBackground = True}
        th.Start()
        Assert.True(WaitFor(Function() followed.Count > 0))
        Thread.Sleep(3500)
        follow.Cid = 0
        Assert.True(th.Join(5000))
        Assert.Equal("水4", Strokes(followed))
    End Sub

    <Fact>
    Sub HttpPostGivesTheReplyOrTheError()
        Dim form As New List(Of KeyValuePair(Of String, String)) From {
            New KeyValuePair(Of String, String)("Action", "Hanzi"), New KeyValuePair(Of String, String)("char", "永")}
        Dim replies As New List(Of String)
        ' The same form goes to the live server and to the closed port. ReGet gets the character's
        ' JSON from the first and the exception text from the second.
        For Each url In {Fx.Url, Fx.ClosedUrl}
            Dim post As New HttpPost(url, form)
            AddHandler post.ReGet, AddressOf replies.Add
            post.Send()
        Next
        Assert.StartsWith("{""Id"":27704,""Han"":""永""", replies(0))
        Assert.Contains("Exception", replies(1))
    End Sub

    <Fact>
    Sub GetHtmlGivesThePageOrAnError()
        File.WriteAllText(Path.Combine(Fx.Folder, "page.html"), "汉字 page")
        ' GetHTML decodes the page with the named encoding, and GetStr raises ReServer with the
        ' same text. A failed request returns text starting with "ERROR! " instead of throwing.
        Assert.Equal("汉字 page", New GetHtml().GetHTML(Fx.Url & "page.html", "utf-8"))
        Dim page As New GetHtml(Fx.Url & "page.html")
        Dim served As String = Nothing
        AddHandler page.ReServer, Sub(s) served = s
        page.GetStr()
        Assert.Equal("汉字 page", served)
        Assert.StartsWith("ERROR! ", New GetHtml().GetHTML(Fx.ClosedUrl & "page.html", "utf-8"))
    End Sub

    <Fact>
    Sub UpdateTellsWhetherTheServedVersionIsHigher()
        Directory.CreateDirectory(Path.Combine(Fx.Folder, "softdown", "App"))
        File.WriteAllText(Path.Combine(Fx.Folder, "softdown", "App", "update.html"), "3|notes")
        ' update's request goes through the default proxy, which is pointed at the server. The
        ' server's wildcard prefix answers any host and serves the file by its path. The old proxy
        ' is restored afterwards.
        Dim proxy As IWebProxy = WebRequest.DefaultWebProxy
        WebRequest.DefaultWebProxy = New WebProxy(Fx.Url)
        Try
            ' The served version is 3, so an installed version 2 must report True and version 3
            ' must report False.
            For Each pair In {(2, True), (3, False)}
                Dim check As New update("", "", "App", pair.Item1)
                Dim answers As New ConcurrentQueue(Of Boolean)
                AddHandler check.ReVersion, AddressOf answers.Enqueue
                Dim th As New Thread(AddressOf check.GetNewVersion) With {.IsBackground = True}
                th.Start()
                Assert.True(WaitFor(Function() answers.Count > 0))
                ' Only the first answer counts, so the thread is aborted as soon as it arrives.
                th.Abort()
                Assert.Equal(pair.Item2, answers.First())
            Next
        Finally
            WebRequest.DefaultWebProxy = proxy
        End Try
    End Sub

    <Fact>
    Sub UpDataDownloadsEachFileThenStartsTheMainProgram()
        Directory.CreateDirectory(Path.Combine(Fx.Folder, "upd-sub"))
        File.WriteAllText(Path.Combine(Fx.Folder, "upd-a.txt"), "a")
        File.WriteAllText(Path.Combine(Fx.Folder, "upd-sub", "b.txt"), "b")
        ' Files left by an earlier run are deleted so the checks see only this run's downloads.
        For Each old In {"upd-a.txt", "upd-main.sh.started"}
            File.Delete(Path.Combine(AppDir, old))
        Next
        If Directory.Exists(Path.Combine(AppDir, "upd-sub")) Then Directory.Delete(Path.Combine(AppDir, "upd-sub"), True)
        ' The main program is a shell script that creates a .started file next to itself when run.
        ' chmod makes it executable.
        File.WriteAllText(AppDir & "upd-main.sh", "#!/bin/sh" & vbLf & "touch ""$0.started""" & vbLf)
        Process.Start("chmod", "+x """ & AppDir & "upd-main.sh""").WaitForExit()

        ' Each name in Files is fetched from Website and saved at the same relative path under the
        ' application folder, including the sub folder. Then SoftMain is started and ReAct gets
        ' Over once.
        Dim up As New UpData With {.Website = Fx.Url, .Files = New List(Of String) From {"upd-a.txt", "upd-sub/b.txt"}, .SoftMain = "upd-main.sh"}
        Dim acts As New ConcurrentQueue(Of String)
        AddHandler up.ReAct, AddressOf acts.Enqueue
        up.Run()
        Assert.True(WaitFor(Function() File.Exists(AppDir & "upd-main.sh.started")))
        ' The pause gives UpData time to raise any further ReAct after starting the script.
        Thread.Sleep(1000)
        Assert.Equal({"Over"}, acts)
        Assert.Equal("a", File.ReadAllText(Path.Combine(AppDir, "upd-a.txt")))
        Assert.Equal("b", File.ReadAllText(Path.Combine(AppDir, "upd-sub/b.txt")))

        File.Delete(AppDir & "upd-main.sh.started")
        ' A file the server lacks must stop UpData: ReAct never reports Over and the main program
        ' is not started.
        Dim failing As New UpData With {.Website = Fx.Url, .Files = New List(Of String) From {"upd-none.txt"}, .SoftMain = "upd-main.sh"}
        Dim failActs As New ConcurrentQueue(Of String)
        AddHandler failing.ReAct, AddressOf failActs.Enqueue
        failing.Run()
        Assert.True(WaitFor(Function() failActs.Count > 0))
        Thread.Sleep(1000)
        Assert.DoesNotContain("Over", failActs)
        Assert.False(File.Exists(AppDir & "upd-main.sh.started"))
    End Sub
End Class
