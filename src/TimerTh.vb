Imports System.Threading
''' <summary>
''' Runs code on a fixed delay. Interval is in milliseconds and is 100 unless the second constructor
''' sets it.
''' </summary>
Public Class TimerTh
    Dim Interval As Integer = 100
    Public Event StopSleep(ByVal b As Boolean)
    Public Event OneTime(ByVal b As Boolean)
    Public Sub New()

    End Sub
    Public Sub New(ByVal int As Integer)
        Interval = int
    End Sub
    ''' <summary>
    ''' Blocks the calling thread for Interval milliseconds, then raises StopSleep on that same
    ''' thread.
    ''' </summary>
    Public Sub Sleep()
        Thread.Sleep(Interval)
        RaiseEvent StopSleep(True)
    End Sub
    Public Property IsRun() As Boolean
        Get
            Return _isRun
        End Get
        Set(ByVal value As Boolean)
            _isRun = value
        End Set
    End Property
    Dim _isRun As Boolean = False
    ''' <summary>
    ''' Never returns, so callers run it on a thread of its own. Each Interval it raises OneTime
    ''' only while IsRun is true, so clearing IsRun pauses the ticks without ending the loop.
    ''' </summary>
    Public Sub Run()
        While True
            Thread.Sleep(Interval)
            If _isRun Then
                RaiseEvent OneTime(True)
            End If
        End While
    End Sub
End Class
