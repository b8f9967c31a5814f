''' <summary>
''' Holds a name plus two integer counts, Xnum and Ynum. Both counts start at 1 and are set through
''' the constructors or the properties, with no range check.
''' </summary>
Public Class XYN
    Public Property Name As String
    Dim Xn As Integer = 1 '小方块份数X
    Dim Yn As Integer = 1
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Leaves Name as Nothing.
    ''' </summary>
    Public Sub New(ByVal x As Integer, ByVal y As Integer)
        Xn = x
        Yn = y
    End Sub
    Public Sub New(ByVal n As String, ByVal x As Integer, ByVal y As Integer)
        Name = n
        Xn = x
        Yn = y
    End Sub
    Property Xnum() As Integer
        Get
            Return Xn
        End Get
        Set(ByVal value As Integer)
            Xn = value
        End Set
    End Property
    Property Ynum() As Integer
        Get
            Return Yn
        End Get
        Set(ByVal value As Integer)
            Yn = value
        End Set
    End Property
End Class
