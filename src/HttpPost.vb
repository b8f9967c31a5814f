' Posts key-value pairs as a URL-encoded form and raises ReGet with the response body, or with the
' exception text on failure.
Imports System.Net.Http
Public Class HttpPost
    Private url As String = ""
    Private Data As String
    Private DataLi As List(Of KeyValuePair(Of String, String))
    Public Event ReGet(ByVal str As String)
    Public Sub New(ByVal u As String, ByVal d As List(Of KeyValuePair(Of String, String)))
        url = u
        DataLi = d
    End Sub
    Public Sub Send()
        postKV()
    End Sub

#Region "发送POST，键值对"
    Private Sub postKV()
        Try
            Dim client As HttpClient = New HttpClient()

            Dim content As HttpContent = New FormUrlEncodedContent(DataLi)

            ' Blocks the calling thread on .Result until the body is read. GetOne runs Send on its
            ' own thread, while r calls it directly.
            Dim resStr As String = client.PostAsync(url, content).Result.Content.ReadAsStringAsync.Result

            RaiseEvent ReGet(resStr)
        Catch ex As Exception
            RaiseEvent ReGet(ex.ToString)
        End Try
    End Sub
#End Region

End Class
