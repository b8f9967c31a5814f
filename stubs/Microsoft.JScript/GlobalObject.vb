''' <summary>
''' Stand-in for Microsoft.JScript.GlobalObject, which Mono does not hold: unescape only, decoding
''' %XX and %uXXXX as JavaScript's unescape does and keeping everything else.
''' </summary>
Public Class GlobalObject
    Public Shared Function unescape(ByVal str As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim i As Integer = 0
        While i < str.Length
            Dim u As Integer = If(str(i) = "%"c AndAlso i + 1 < str.Length AndAlso str(i + 1) = "u"c, HexAt(str, i + 2, 4), -1)
            Dim x As Integer = If(str(i) = "%"c, HexAt(str, i + 1, 2), -1)
            If u >= 0 Then
                sb.Append(ChrW(u))
                i += 6
            ElseIf x >= 0 Then
                sb.Append(ChrW(x))
                i += 3
            Else
                sb.Append(str(i))
                i += 1
            End If
        End While
        Return sb.ToString()
    End Function

    ' The value of the len hex digits at start, or -1 when they are not all there.
    Private Shared Function HexAt(ByVal s As String, ByVal start As Integer, ByVal len As Integer) As Integer
        If start + len > s.Length Then Return -1
        Dim n As Integer = 0
        For k As Integer = start To start + len - 1
            If Not System.Uri.IsHexDigit(s(k)) Then Return -1
            n = n * 16 + System.Uri.FromHex(s(k))
        Next
        Return n
    End Function
End Class
