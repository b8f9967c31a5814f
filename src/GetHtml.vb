' Downloads a page as text in a named encoding and returns it directly or through the ReServer
' event.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Net.Http
Public Class GetHtml
    Public Event ReServer(ByVal S As String)
    Dim Url As String
    Public Sub New()

    End Sub
    Public Sub New(ByVal u As String)
        Url = u
    End Sub
    Public Sub GetStr()
        RaiseEvent ReServer(GetHTML(Url, "Utf-8"))
    End Sub

#Region "获取源文件"

    ''' <summary>
    ''' Returns the body on success, or "ERROR! " followed by the exception message on any failure,
    ''' so callers must check that prefix. An instance made with the parameterless constructor has
    ''' no Url, so GetStr reports an error.
    ''' </summary>
    Public Function GetHTML(ByVal strPage As String, ByVal CodeType As String) As String
        Dim strHTML As String = "NULL"
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(strPage), HttpWebRequest)
            Dim response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
            Dim myStreamReader As StreamReader = New StreamReader(response.GetResponseStream(), System.Text.Encoding.GetEncoding(CodeType))
            strHTML = myStreamReader.ReadToEnd()
            request.Abort()
            response.Close()
            myStreamReader.Close()
        Catch ex As Exception
            strHTML = "ERROR! " & ex.Message
        End Try

        Return strHTML
    End Function

#End Region

End Class
