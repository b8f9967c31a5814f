Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    ''' <summary>
    ''' Runs a job that shows message boxes (under Xvfb), closes each box and returns their texts.
    ''' </summary>
    Function BoxTexts(ByVal job As Action) As List(Of String)
        Dim seen As New List(Of String)
        Dim closed As New HashSet(Of Form)
        Dim done As Boolean = False
        Dim closer As New Thread(
            Sub()
                While Not done
                    Try
                        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList()
                            Dim text As FieldInfo = box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                            If text IsNot Nothing AndAlso box.IsHandleCreated AndAlso closed.Add(box) Then
                                seen.Add(text.GetValue(box))
                                box.Invoke(Sub() box.Close())
                            End If
                        Next
                    Catch ex As InvalidOperationException
                        ' The list of forms changed while it was read: read it again.
                    End Try
                    Thread.Sleep(50)
                End While
            End Sub)
        closer.Start()
        Try
            job()
        Finally
            done = True
            closer.Join()
        End Try
        Return seen
    End Function

    ''' <summary>
    ''' Waits until the condition holds, for at most the given seconds.
    ''' </summary>
    Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 20) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        While Not condition() AndAlso Now < until
            Thread.Sleep(50)
        End While
        Return condition()
    End Function

    Function NewTempDir() As String
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString())
        IO.Directory.CreateDirectory(dir)
        Return dir
    End Function
End Module
