Imports System.IO
Imports Microsoft.JScript
Imports Newtonsoft.Json.JsonConvert

Public Class MyJson

    Public Event ReObj(ByVal obj As Object)

    Private _Obj As Object
    Private _Path As String
    ''' <summary>
    ''' Empty means MyDes keeps its default key; any other value replaces it before reading or
    ''' writing.
    ''' </summary>
    Private _Key As String = ""

    Public Property Obj() As Object
        Get
            Return _Obj
        End Get
        Set(value As Object)
            _Obj = value
        End Set
    End Property
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(value As String)
            _Path = value
        End Set
    End Property

    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(value As String)
            _Key = value
        End Set
    End Property

    Public Sub SaveJson()

        Dim M As String = SerializeObject(Obj)
        ' Mode 2 selects FileMode.Create, so an existing file is overwritten with the plain JSON
        ' text.
        writeNewtext(_Path, 2, M)
    End Sub


    Public Sub SaveJsonDes()

        Dim M As String = SerializeObject(Obj)
        ' The constructor keeps the JSON as plaintext and prepares the file; WriteStr then
        ' encrypts it under the chosen key.
        Dim desFile As New MyDes(M, _Path)
        If Key <> "" Then
            desFile.TheKay = Key
        End If
        desFile.WriteStr()
    End Sub
    Public Sub ReadJson()
        Try

            Dim JsonObj As Object = DeserializeObject(Of Object)(GetTxt)
            RaiseEvent ReObj(JsonObj)
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try


    End Sub


    Public Sub ReadJsonDes()
        Try
            ' Empty plaintext is passed because only ReadStrFn is used; its exceptions land in the
            ' Catch below.
            Dim desFile As New MyDes("", _Path)
            If Key <> "" Then
                desFile.TheKay = Key
            End If
            Dim M As String = desFile.ReadStrFn()

            MsgBox(M)
            ' With Object as target, Json.NET returns its own token objects rather than a typed
            ' class.
            Dim JsonObj As Object = DeserializeObject(Of Object)(M)
            RaiseEvent ReObj(JsonObj)

        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try

    End Sub

    Public Function ReadJsonD() As String
        Dim Str As String = ""
        Try
            Dim desFile As New MyDes("", _Path)
            If Key <> "" Then
                desFile.TheKay = Key
            End If
            Str = desFile.ReadStrFn()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        ' Returns an empty string when reading or decryption fails, after showing the message.
        Return Str
    End Function


    Private Function writeNewtext(ByVal filePath As String, ByVal opi As Integer, ByVal msg As String) As String


        If filePath = "" Then Return "Fail"

        Dim fm As FileMode
        ' 1 appends, 3 opens an existing file, and 2 or any other value creates or truncates.
        Select Case opi
            Case 1
                fm = FileMode.Append
            Case 2
                fm = FileMode.Create
            Case 3
                fm = FileMode.Open
            Case Else
                fm = FileMode.Create
        End Select
        Try
            Dim fs As New FileStream(filePath, fm)
            Dim str As New StreamWriter(fs)
            str.WriteLine(msg)
            str.Close()
            fs.Close()
            Return "Fail"
        Catch ex As Exception
            Return "Fail"
        End Try
    End Function
    Private Function GetTxt() As String
        Dim M As String = ""
        Try

            M = File.ReadAllText(_Path)
            ' JScript unescape decodes %xx and %uxxxx sequences before parsing; any read error
            ' yields an empty string.
            M = GlobalObject.unescape(M)
        Catch ex As Exception
            M = ""
        End Try

        Return M

    End Function

End Class
