Imports System.IO

Public Class WR
    Public Property FileName As String = ""
    Public Property FileValue As String = ""
    Private Folder As New Ford
    ''' <summary>
    ''' Append and Create both build the folder chain first. Each then writes FileValue plus a line
    ''' break, either appending or replacing the file.
    ''' </summary>
    Public Sub Append()
        BulidFords()
        writetext(1)
    End Sub
    Public Sub Create()
        BulidFords()
        writetext(2)
    End Sub
    Private Sub BulidFords()
        If Not Folder.blnFileExist(FileName) Then
            Dim slashPos As Integer = 1
            Dim rounds As Integer = 1
            ' Walks the path left to right, one backslash at a time. Each prefix for which
            ' Folder.blnFileExist is false goes to Folder.BulidFord. "C:\a\b\x.log" yields "C:",
            ' "C:\a", then "C:\a\b". The walk stops after 50 rounds.
            While slashPos < InStrRev(FileName, "\")
                slashPos = InStr(slashPos + 1, FileName, "\")
                Dim createpath As String = Left(FileName, slashPos - 1)
                If Not Folder.blnFileExist(createpath) Then
                    Folder.BulidFord(createpath)
                End If
                rounds += 1
                If rounds > 50 Then
                    Exit While
                End If
            End While
        End If
    End Sub
    Public Sub writetext(ByVal opi As Object)
        Try
            Dim PathFileName As String = FileName
            ' An empty name writes nothing, and any I/O error is caught and ignored.
            If PathFileName = "" Then : Exit Sub : End If
            Dim f As FileMode
            Dim FS As FileStream
            Select Case opi
                Case 1 : f = FileMode.Append
                Case 2 : f = FileMode.Create
                ' Opens an existing file and writes from its start, over the old bytes.
                Case 3 : f = FileMode.Open
                Case Else : f = FileMode.Create
            End Select
            FS = New FileStream(PathFileName, f)
            Dim Sw As New StreamWriter(FS)
            Sw.WriteLine(FileValue)
            Sw.Close()
            FS.Close()
        Catch ex As Exception
        End Try
    End Sub
End Class
