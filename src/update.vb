Imports Newtonsoft.Json
Imports System.Net
Imports System.Threading

Public Class update
    WithEvents myWebclient As New WebClient
    Dim FileIndex As Integer = 0
    Dim MainStarted As Boolean = False
    Dim FileNums As Integer = 0
    Dim MainFileName As String
    Dim SoftBuy As Boolean = False
    Dim NowBtnId As Integer = 0

    Dim SoftName As String = ""
    Dim Website As String = ""
    Dim SoftMain As String = ""
    Dim version As Integer = 0
    Private UpdateInfo As Array
    Public Event ReVersion(b As Boolean)
    ''' <summary>
    ''' A non-empty software name gets a trailing "/" so that it forms a path segment of the update
    ''' URL. Caching is turned off so each poll sees fresh content.
    ''' </summary>
    Public Sub New(ByVal wb As String, ByVal sm As String, ByVal sn As String, ByVal vr As Integer)
        myWebclient.CachePolicy = New System.Net.Cache.RequestCachePolicy(System.Net.Cache.RequestCacheLevel.NoCacheNoStore)
        Website = wb
        SoftMain = sm
        SoftName = sn
        version = vr
        If SoftName <> "" Then
            SoftName += "/"
        End If
    End Sub
    ''' <summary>
    ''' Never returns. Every 5 seconds it passes the update URL to GetHtml.GetHTML and splits the
    ''' result on "|". It raises ReVersion(True) when the first field, read as an integer, exceeds
    ''' version: with version 3, a result of "4|..." gives True. Any error, such as a non-numeric
    ''' first field, is swallowed and the next poll retries.
    ''' </summary>
    Public Sub GetNewVersion()
        While True
            Dim UpdateUrl As String = "http://www.soft-updates.example/softdown/" + SoftName + "update.html"
            Try
                Dim RH As New GetHtml
                Dim RES = RH.GetHTML(UpdateUrl, "utf-8")
                UpdateInfo = Split(RES, "|")
                If CInt(UpdateInfo(0)) > version Then
                    RaiseEvent ReVersion(True)
                Else
                    RaiseEvent ReVersion(False)
                End If
            Catch ex As Exception

            End Try
            Threading.Thread.Sleep(5000)
        End While
    End Sub
End Class
