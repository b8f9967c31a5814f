''' <summary>
''' 文件夹：检查文件是否存在，建立文件夹。
''' </summary>
Public Class Ford
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Passing a path creates that folder and any missing parents. CreateDirectory leaves an
    ''' existing folder alone.
    ''' </summary>
    Public Sub New(ByVal p As String)
        BulidFord(p)
    End Sub
    Public Function blnFileExist(ByVal strFile As String) As Boolean
        Return System.IO.File.Exists(strFile)
    End Function
    Public Sub BulidFord(ByVal strPath As String)
        System.IO.Directory.CreateDirectory(strPath)
    End Sub
End Class
