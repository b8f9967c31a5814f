' Requests stroke decompositions of Chinese characters from a server and reports them through
' events. Ch and r walk HanA one character at a time. r first looks for a .Han file under SplitLib
' and reads it on a worker thread, otherwise it posts a form request. Ch and run always post. Both
' paths end in handlers that share DoneCount for progress, and posted results are passed to
' saveCh, which starts a MyDes write to the matching .Han path.
Imports System
Imports System.IO
Imports System.Threading
Imports CyvoTo.MyDes
Imports CyvoTo.GetHtml
Imports Newtonsoft.Json
Imports System.Net.Http
Public Class GetCh
    ''' <summary>
    ''' The handlers post_ReGet and St_ReCh both update this count from worker threads, so it is
    ''' changed only through Interlocked.Increment. Each Ch or r pass resets it to zero.
    ''' </summary>
    Private DoneCount As Integer = 0
    Private Folder As New Ford()
    Public Event ReCh(ByVal zi As Hanzi)
    Public Event ReSta(ByVal s As String)
    Public Event ReSty(ByVal p As String)
    Public Property Cid As Integer = 1
    Public Property Pid As String = ""
    Public Property Typ As String = "GetCh"
    Public Property HanA As String = "爱情像个坟墓"
    Public Property Server As String = New MyDes().decrypt("")
    Public Sub run()
        Dim asked As Integer = 0
        ' Polls until a caller sets Cid to zero or below, and sends an empty-character request
        ' only when Cid differs from the last one asked. For example, Cid 1 sends once, setting
        ' Cid to 5 sends again, and setting it to 0 ends the loop.
        While (Cid > 0)
            If (Cid <> asked) Then
                GetOne("")
                asked = Cid
                Threading.Thread.Sleep(2500)
            End If
        End While
    End Sub
    Public Sub Ch()
        DoneCount = 0
        ' Mid is 1-based, so i runs from 1 to Length and each pass takes one character. GetOne
        ' returns at once because its post runs on its own thread, and the 3-second sleep spaces
        ' out the requests.
        For i As Integer = 1 To HanA.Length
            Dim OneHan As String = Mid(HanA, i, 1)
            RaiseEvent ReSta("正在对汉字<" & OneHan & ">进行笔画拆解")
            GetOne(OneHan)
            Thread.Sleep(3000)
        Next
    End Sub
    Public Sub r()
        System.Diagnostics.Trace.WriteLine("timed==============================" & Now())
        DoneCount = 0
        For i As Integer = 1 To HanA.Length
            Dim OneHan As String = Mid(HanA, i, 1)
            Dim fp As String = AppDomain.CurrentDomain.BaseDirectory & "SplitLib\" & OneHan & ".Han"
            ' A missing file means a fresh request. Unlike GetOne, this code calls Send directly,
            ' so the loop waits for each response before moving to the next character.
            If Folder.blnFileExist(fp) = False Then
                Threading.Thread.Sleep(500)
                RaiseEvent ReSta("正在对汉字<" & OneHan & ">进行笔画拆解")
                Dim list As List(Of KeyValuePair(Of String, String)) = New List(Of KeyValuePair(Of String, String))
                list.Add(New KeyValuePair(Of String, String)("Action", "Hanzi"))
                list.Add(New KeyValuePair(Of String, String)("Typ", Typ))
                list.Add(New KeyValuePair(Of String, String)("char", OneHan))
                list.Add(New KeyValuePair(Of String, String)("Path", CStr(Cid)))
                Dim post As HttpPost = New HttpPost(Server, list)
                AddHandler post.ReGet, AddressOf post_ReGet
                post.Send()
            Else
                RaiseEvent ReSta("正在对汉字<" & OneHan & ">进行笔画读取")
                ' The existing file is read by MyDes.ReadCh on a new thread, and its result
                ' arrives in St_ReCh.
                Dim dec As New CyvoTo.MyDes("", fp)
                AddHandler dec.ReCh, AddressOf St_ReCh      ' 注册事件
                Dim DesTh As New Thread(AddressOf dec.ReadCh)
                DesTh.Start()
            End If
        Next
    End Sub
    Private Sub St_ReCh(ByVal Ch As Hanzi)
        Dim done As Integer = Interlocked.Increment(DoneCount)
        RaiseEvent ReSta("汉字<" & Ch.Han & ">笔画读取完成，完成总进度：" & done & "/" & HanA.Length)
        RaiseEvent ReCh(Ch)
        If (done >= HanA.Length) Then
            RaiseEvent ReSta("笔画拆解全部结束")
        End If
    End Sub
    Private Sub GetOne(ByVal h As String)
        Dim list As List(Of KeyValuePair(Of String, String)) = New List(Of KeyValuePair(Of String, String))
        list.Add(New KeyValuePair(Of String, String)("Action", "Hanzi"))
        list.Add(New KeyValuePair(Of String, String)("Typ", Typ))
        list.Add(New KeyValuePair(Of String, String)("char", h))
        list.Add(New KeyValuePair(Of String, String)("Path", CStr(Cid)))
        Dim post As HttpPost = New HttpPost(Server, list)
        AddHandler post.ReGet, AddressOf post_ReGet
        Dim th As Thread = New Thread(AddressOf post.Send)
        th.Start()
    End Sub
    Private Sub post_ReGet(ByVal str As String)
        Try
            ' The count goes up before parsing, so a response that fails still advances progress.
            ' HttpPost passes exception text to this handler, and that text cannot be deserialized
            ' as a Hanzi, so it ends in the Catch.
            Dim done As Integer = Interlocked.Increment(DoneCount)
            Dim ch As Hanzi = JsonConvert.DeserializeObject(Of Hanzi)(str)
            RaiseEvent ReSta("汉字<" & ch.Han & ">笔画拆解完成，完成总进度：" & done & "/" & HanA.Length)
            System.Diagnostics.Trace.WriteLine(ch.Path)
            RaiseEvent ReCh(ch)
            saveCh(ch)
            If (done >= HanA.Length) Then
                RaiseEvent ReSta("笔画拆解全部结束")
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine("Str=" & str)
        End Try
    End Sub
    Private Sub saveCh(ByVal ch As Hanzi)
        Dim LibDir As String = System.IO.Path.GetFullPath(AppDomain.CurrentDomain.BaseDirectory & "SplitLib\")
        Dim DesFP As String = System.IO.Path.GetFullPath(LibDir & ch.Han & ".Han")
        ' GetFullPath resolves any .. or separators inside Han, so a name such as ..\x resolves
        ' outside SplitLib and is skipped instead of written.
        If Not DesFP.StartsWith(LibDir, StringComparison.OrdinalIgnoreCase) Then
            System.Diagnostics.Trace.WriteLine("Skip=" & DesFP)
            Return
        End If
        System.Diagnostics.Trace.WriteLine(DesFP)
        Dim dec As New CyvoTo.MyDes(ch.Path, DesFP)
        Dim W As New Thread(AddressOf dec.WriteStr)
        W.Start()
    End Sub
    '时间戳转换添加任意天后的时间
    Private Function Unix(ByVal t As Int32) As Int64
        Dim StartTime As DateTime = TimeZone.CurrentTimeZone.ToLocalTime(New DateTime(1970, 1, 1))
        Return CLng(Int((Now.AddDays(t) - StartTime).TotalSeconds))
    End Function
End Class
