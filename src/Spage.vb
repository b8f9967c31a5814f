''' <summary>
''' 样式页：MyDes.ReSt 传出的类型，尚无成员。
''' </summary>
Public Class Spage
End Class
