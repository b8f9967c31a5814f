''' <summary>
''' 文本文件：文件或其文件夹不存在时建立，已有的文件不动。
''' </summary>
Public Class Text
    Private FilePath As String
    Public Sub New(ByVal p As String)
        FilePath = p
    End Sub
    Public Sub CreatFile()
        If System.IO.File.Exists(FilePath) Then Return
        ' The last slash of either kind ends the parent folder. Constructing a Ford creates that
        ' folder before the empty file is made.
        Dim i As Integer = FilePath.LastIndexOfAny({"\"c, "/"c})
        If i > 0 Then
            Dim dir As New Ford(FilePath.Substring(0, i))
        End If
        System.IO.File.Create(FilePath).Close()
    End Sub
End Class
