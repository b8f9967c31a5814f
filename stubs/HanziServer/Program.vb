' Stand-in for the Hanzi server that GetCh talks to, which can't be had here.
' Start: mono HanziServer.exe <port> <folder>
' POST Action=Hanzi answers the strokes of a character, from the npm package hanzi-writer-data
' installed in this folder; GET serves the files of <folder>, also when asked as a proxy.
Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Module Program
    Sub Main(args As String())
        Dim dataDir As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "node_modules", "hanzi-writer-data")
        Dim listener As New HttpListener()
        ' A wildcard host, so that requests sent through a proxy (absolute URL, any host) reach it too.
        listener.Prefixes.Add("http://*:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Listening on http://127.0.0.1:" & args(0) & "/")
        While True
            Dim ctx As HttpListenerContext = listener.GetContext()
            Console.WriteLine(ctx.Request.HttpMethod & " " & ctx.Request.RawUrl)
            Dim status As Integer = HttpStatusCode.NotFound
            Dim body As Byte() = {}
            ' A request that names no file, such as Path=0 sent while GetCh.run stops, is answered 404.
            Try
                If ctx.Request.HttpMethod = "POST" Then
                    Dim form As New Dictionary(Of String, String)
                    For Each pair As String In New StreamReader(ctx.Request.InputStream).ReadToEnd().Split("&"c)
                        Dim kv As String() = pair.Split("="c)
                        form(WebUtility.UrlDecode(kv(0))) = WebUtility.UrlDecode(If(kv.Length > 1, kv(1), ""))
                    Next
                    Dim han As String = form("char")
                    If han = "" Then han = Char.ConvertFromUtf32(CInt(form("Path")))
                    Dim file As String = Path.Combine(dataDir, han & ".json")
                    If form("Action") = "Hanzi" AndAlso System.IO.File.Exists(file) Then
                        Dim strokes As JToken = JObject.Parse(System.IO.File.ReadAllText(file))("strokes")
                        Dim zi = New With {.Id = Char.ConvertToUtf32(han, 0), .Han = han, .Path = String.Join(" ", strokes.Values(Of String)())}
                        status = HttpStatusCode.OK
                        body = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(zi))
                    End If
                Else
                    Dim file As String = Path.Combine(args(1), Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath).TrimStart("/"c))
                    If System.IO.File.Exists(file) Then
                        status = HttpStatusCode.OK
                        body = System.IO.File.ReadAllBytes(file)
                    End If
                End If
            Catch ex As Exception
                Console.Error.WriteLine(ex.Message)
            End Try
            ctx.Response.StatusCode = status
            ctx.Response.OutputStream.Write(body, 0, body.Length)
            ctx.Response.Close()
        End While
    End Sub
End Module
