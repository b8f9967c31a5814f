Imports System.IO
Imports System.Threading
Imports CyvoTo
Imports Xunit

Public Class FileJobsTests
    <Fact>
    Sub TimerThUsesTheGivenInterval()
        ' The interval is in milliseconds. Sleep must block about that long, between 400 and 1000
        ' ms, and then raise StopSleep with True.
        Dim timer As New TimerTh(400)
        Dim stopped As Boolean = False
        AddHandler timer.StopSleep, Sub(b) stopped = b
        Dim watch As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        timer.Sleep()
        Assert.True(stopped)
        Assert.InRange(watch.ElapsedMilliseconds, 400, 1000)

        Dim ticks As Integer = 0
        AddHandler timer.OneTime, Sub(b) Interlocked.Increment(ticks)
        Dim th As New Thread(AddressOf timer.Run) With {.IsBackground = True}
        th.Start()
        ' Run loops on its own thread but must raise no OneTime while IsRun is False. Once IsRun
        ' is True, one second at a 400 ms interval should give one to three ticks.
        Thread.Sleep(1000)
        Assert.Equal(0, ticks)
        timer.IsRun = True
        Thread.Sleep(1000)
        Assert.InRange(ticks, 1, 3)
    End Sub

    <Fact>
    Sub TraceLogAppendsToTodaysLog()
        Dim line As String = "log " & Guid.NewGuid().ToString()
        Call New TraceLog With {.LogStr = line}.Run()
        ' The log is a file named by today's date in a fixed folder under the application
        ' directory. The new line must be its last line.
        Dim log As String = AppDomain.CurrentDomain.BaseDirectory & "日志/" & Format(Now(), "yyyyMMdd") & ".Log"
        Assert.Equal(line, File.ReadAllLines(log).Last())
    End Sub

    <Fact>
    Sub WRMakesFoldersThenCreateReplacesAndAppendAdds()
        ' The two folder levels under the fresh temp folder do not exist yet. Create must build
        ' them, Append adds a line, and a second Create replaces the contents.
        Dim f As String = NewTempDir() & "\a\b\f.txt"
        Call New WR With {.FileName = f, .FileValue = "one"}.Create()
        Call New WR With {.FileName = f, .FileValue = "two"}.Append()
        Assert.Equal({"one", "two"}, File.ReadAllLines(f))
        Call New WR With {.FileName = f, .FileValue = "three"}.Create()
        Assert.Equal({"three"}, File.ReadAllLines(f))
    End Sub

    <Fact>
    Sub ZipHelperDeletesAndListsFiles()
        Dim dir As String = NewTempDir()
        For Each name In {"a.dll", "b.txt", "c.exe", "D.GIF", "e.jpg", "f.png"}
            File.WriteAllText(Path.Combine(dir, name), name)
        Next
        ' Making a.dll an hour older than c.exe fixes the order: GetAllFile must return
        ' executables and libraries newest first, while showing one box for each of the six files.
        File.SetLastWriteTime(Path.Combine(dir, "a.dll"), Now.AddHours(-1))
        Dim helper As New ZipHelper()
        Dim result As Object = Nothing
        Dim boxes As List(Of String) = BoxTexts(Sub() result = helper.GetAllFile(dir))
        Assert.Equal(6, boxes.Count)
        Assert.Contains(Path.Combine(dir, "b.txt"), boxes)
        Assert.Equal({Path.Combine(dir, "c.exe"), Path.Combine(dir, "a.dll")}, result)
        ' GetVideoFiles returns the gif and the jpg but not the png, with the gif name
        ' lower-cased. Sorting removes any dependence on directory order.
        Assert.Equal({"d.gif", "e.jpg"}, helper.GetVideoFiles(dir).OrderBy(Function(s) s))

        ' ZipRun, given a single file name, deletes that file.
        Call New ZipHelper(Path.Combine(dir, "b.txt")).ZipRun()
        Assert.False(File.Exists(Path.Combine(dir, "b.txt")))
    End Sub
End Class
