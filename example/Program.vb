' Prints the strokes of a few characters: GetCh.r fetches them from the Hanzi server and caches
' them in SplitLib, so a second run reads them from there.
' Usage: mono Example.exe <server address> <characters>
Imports System.Threading
Imports CyvoTo

Module Program
    Sub Main(args As String())
        Dim getter As New GetCh With {.Server = args(0), .HanA = args(1)}
        Dim come As Integer = 0
        AddHandler getter.ReSta, Sub(s) Console.WriteLine(s)
        AddHandler getter.ReCh,
            Sub(zi)
                Console.WriteLine(zi.Han & ": " & (zi.Path.Split("M"c).Length - 1) & " strokes")
                Interlocked.Increment(come)
            End Sub
        getter.r()
        While come < args(1).Length
            Thread.Sleep(100)
        End While
    End Sub
End Module
