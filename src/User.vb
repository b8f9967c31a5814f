''' <summary>
''' Plain holder of string fields for one user record, with no logic or validation.
''' </summary>
Public Class User
    Public Property SoftId As String
    Public Property SoftMac As String
    Public Property Bind As String
    Public Property WeixinId As String
    Public Property Vip As String
    Public Property Succ As String
    Public Sub New()

    End Sub
   
End Class
