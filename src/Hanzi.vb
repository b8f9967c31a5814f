Public Class Hanzi
    
    Public Property Id As Integer = 1
    ' Auto-implemented
    Public Property Han As String
    ' Auto-implemented
    Public Property Path As String
    ' Auto-implemented

End Class
Public Class HanArr

    Public Property Arr As List(Of Hanzi) = New List(Of Hanzi)
    ' Auto-implemented

End Class
