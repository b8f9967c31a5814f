' Lists files in one directory: one routine returns .dll and .exe paths with the newest first, and
' another returns .gif and .jpg names. The path given to the constructor is used only by ZipRun,
' which deletes that file.
Imports System.IO

Public Class ZipHelper

    Private zipFilePath As String = ""
    Event reAct(ByVal a As String)

    Public Sub New()

    End Sub
    Public Sub New(p As String)
        zipFilePath = p
    End Sub
    Public Sub ZipRun()
        File.Delete(zipFilePath)
    End Sub

   
    Public Function GetAllFile(p As String)
        Try

            Dim dir As DirectoryInfo = New DirectoryInfo(p)
            Dim list As List(Of FileInfo) = New List(Of FileInfo)
            Dim result As List(Of String) = New List(Of String)
            ' A message box is shown for every file found, so the loop waits on the user once per
            ' file.
            For Each File As FileInfo In dir.GetFiles
                MsgBox(File.FullName)
                list.Add(File)
            Next
            ' Sorting comes before the extension filter, so the paths that are kept stay in
            ' newest-written-first order.
            Dim sortedList As List(Of FileInfo) = list.OrderByDescending(Function(file) file.LastWriteTime).ToList()
            For Each file As FileInfo In sortedList
                Trace.Write("result=" & file.FullName)
                If file.Extension = ".dll" Or file.Extension = ".exe" Then
                    result.Add(file.FullName)
                End If
            Next
            Return result
        Catch ex As Exception
            ' Any failure, such as a missing directory, gives back an empty string instead of a
            ' list.
            Return ""
        End Try
 
    End Function

    Private Function GetFiles(ByVal filePath As String) As FileInfo()
        Dim dInfo As DirectoryInfo = New DirectoryInfo(filePath)
        Dim sInfo As FileInfo() = dInfo.GetFiles()
        Return sInfo
    End Function

    Public Function GetVideoFiles(ByVal filePath As String) As List(Of String)
        Dim oInfo As DirectoryInfo = New DirectoryInfo(filePath)
        Dim sInfo As FileInfo() = oInfo.GetFiles()
        Dim i As Integer

        Dim [file] As String
        Dim lstVideoFiles As New List(Of String)
        For i = 0 To sInfo.Length - 1

            ' Names are lowercased before the check, so the match ignores case and the result
            ' holds lowercase names without paths.
            [file] = sInfo(i).Name.ToLower()

            If ([file].EndsWith(".gif") OrElse [file].EndsWith(".jpg")) Then

                lstVideoFiles.Add([file])

            End If

        Next

        Return lstVideoFiles

    End Function

End Class
