''' <summary>
''' Appends LogStr as one line to a log file named yyyyMMdd.Log, inside a folder under the
''' application base directory. The constructor replaces the default LogFile with the file name for
''' the current date.
''' </summary>
Public Class TraceLog
    Public Property LogPath As String = System.AppDomain.CurrentDomain.BaseDirectory + "日志"
    Public Property LogFile As String = System.AppDomain.CurrentDomain.BaseDirectory + "日志\Trace.Log"
    Public Property LogStr As String = ""
    Private MyFord As Ford

    ''' <summary>
    ''' 写日志
    ''' </summary>
    Public Sub New()
        MyFord = New Ford(LogPath)
        LogFile = LogPath + "\" + Format(Now(), "yyyyMMdd") + ".Log"
    End Sub
    Public Sub Run()
        Dim logWriter As New WR With {.FileName = LogFile, .FileValue = LogStr}
        logWriter.Append()
    End Sub
End Class
