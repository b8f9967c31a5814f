Imports System.IO
Imports System.Net
Imports System.ComponentModel

Public Class UpData
    Private SoftName As String = ""
    Private m_lngDocSize As Long
    ''' <summary>
    ''' Index into Files of the file being downloaded. It advances only after a download completes
    ''' without error.
    ''' </summary>
    Dim FileIndex As Integer = 0
    ''' <summary>
    ''' Makes sure SoftMain is launched at most once per instance.
    ''' </summary>
    Dim MainStarted As Boolean = False
    Dim FileName As String = ""
    Dim DiskPath As String = ""
    Dim strURL As String = ""
    Dim myWebclient As New WebClient
    Public Event ReAct(act As String)
    Public Property SoftMain As String = ""
    Public Property Files As List(Of String)
    Public Property Website As String = ""
    Public Sub New()
        AddHandler myWebclient.DownloadProgressChanged, AddressOf MyWebclient_DownloadProgressChanged
        AddHandler myWebclient.DownloadFileCompleted, AddressOf myWebclient_DownloadFileCompleted
    End Sub
    ''' <summary>
    ''' Files must be set and non-empty, or Files(0) throws. Files download one at a time: each next
    ''' download starts from the completion handler of the one before.
    ''' </summary>
    Public Sub Run()
        FileName = Files(FileIndex)
        StartDownload()
    End Sub
    Private Sub StartDownload()
        ' For a name with "/" segments, builds each folder level under the base directory. For
        ' "a/b/c.dll" the loop skips the last segment and tries base\a, then base\a\b.
        If InStr(FileName, "/") > 0 Then
            Dim arr As Array = Split(FileName, "/")
            Dim apppath = System.AppDomain.CurrentDomain.BaseDirectory
            For i As Integer = 0 To UBound(arr) - 1
                Dim spath As String = arr(i)
                apppath += "\" + spath
                If blnDirExist(apppath) Then BulidFord(apppath)
            Next
        End If
        ' The URL is Website joined directly to FileName, so Website has to end with its own "/"
        ' for the path to come out right.
        DiskPath = System.AppDomain.CurrentDomain.BaseDirectory + "\" + FileName.Replace("/", "\")
        strURL = Website + FileName
        myWebclient.DownloadFileAsync(New Uri(strURL), DiskPath)
    End Sub


    Private Sub MyWebclient_DownloadProgressChanged(sender As Object, e As DownloadProgressChangedEventArgs)
        ' Keeps only the byte count received so far; the total size is not stored.
        m_lngDocSize = e.BytesReceived
    End Sub

    Private Sub myWebclient_DownloadFileCompleted(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        Try
            ' Rethrowing sends the error to the Catch, which reports it through ReAct and starts
            ' no further download.
            If e.Error IsNot Nothing Then Throw e.Error
            FileIndex += 1
            ' With 3 files, the third completion leaves FileIndex at 3, which is more than 2. The
            ' main program, relative to the base directory, is then started and "Over" is raised.
            If FileIndex > Files.Count - 1 And MainStarted = False Then
                MainStarted = True
                Process.Start(System.AppDomain.CurrentDomain.BaseDirectory + SoftMain)
                RaiseEvent ReAct("Over")
            Else
                FileName = Files(FileIndex)
                StartDownload()
            End If
        Catch ex As Exception
            RaiseEvent ReAct(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Kills every process named SoftName: all of them when there are several, the single one
    ''' otherwise, and nothing when none exist. Any error jumps to Un and is cleared.
    ''' </summary>
    Private Sub EndMySub()
        On Error GoTo Un
        Dim colProcess As Process()
        colProcess = Process.GetProcessesByName(SoftName)
        If colProcess.Length > 1 Then
            For i As Integer = 0 To colProcess.Length - 1
                Dim procFile As String = colProcess(i).MainModule.FileName
                colProcess(i).Kill()
            Next
            Exit Sub
        ElseIf colProcess.Length = 0 Then
            Exit Sub
        End If
        colProcess(0).Kill()
Un:
        If Err.Description <> Nothing Then
            Err.Clear()
        End If
    End Sub
    Private Function Boo_FileExist(ByVal Str_File As String) As Boolean
        Boo_FileExist = System.IO.File.Exists(Str_File)
    End Function
    Function blnFileExist(ByVal strFile As String) As Boolean
        blnFileExist = System.IO.File.Exists(strFile)
    End Function
    ''' <summary>
    ''' Creates strPath only when its parent folder exists. Building levels top-down lets each new
    ''' folder serve as the parent of the next.
    ''' </summary>
    Sub BulidFord(ByVal strPath As String)
        If blnDirExist(strPath) Then
            System.IO.Directory.CreateDirectory(strPath)
        End If
    End Sub
    ''' <summary>
    ''' Tests the parent, not the path itself: it drops the last backslash segment. "C:\app\a\b"
    ''' checks "C:\app\a\".
    ''' </summary>
    Function blnDirExist(ByVal strPath As String) As Boolean
        Dim ss() = strPath.Split("\")
        strPath = String.Empty
        For i As Integer = 0 To ss.Length - 2
            strPath += ss(i) + "\"
        Next
        blnDirExist = System.IO.Directory.Exists(strPath)
    End Function

End Class
