''' <summary>
''' Data holders for one character's stroke result and a list of them.
''' </summary>
Public Class Hanzi
    
    Public Property Id As Integer = 1
    Public Property Han As String
    Public Property Path As String

End Class
Public Class HanArr

    Public Property Arr As List(Of Hanzi) = New List(Of Hanzi)

End Class
