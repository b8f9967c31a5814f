Imports Microsoft.VisualBasic
Imports System.CodeDom.Compiler
Imports System.Reflection

Public Class MyEval

    ''' <summary>
    ''' Compiles a fixed source class in memory as a library and calls its shared Eval through
    ''' reflection; the source returns 3 + 4, so the box shows "method 2: 7".
    ''' </summary>
    Sub Run()
        Dim oCodeProvider As New VBCodeProvider
        Dim oCompilerParam As CompilerParameters
        Dim methodResult As Object = Nothing
        Dim oCompilerResults As CompilerResults
        Dim strCode As String = _
        "Public Class MainClass " & vbCrLf & _
        "   Public Shared Function Eval() As Integer" & vbCrLf & _
        "      Return 3 + 4" & vbCrLf & _
        "   End Function" & vbCrLf & _
        "End Class"

        oCompilerParam = New CompilerParameters
        oCompilerParam.CompilerOptions = "/t:library"
        oCompilerParam.GenerateInMemory = True
        oCompilerResults = oCodeProvider.CompileAssemblyFromSource(oCompilerParam, strCode)

        If oCompilerResults.Errors.Count <> 0 Then
            MsgBox("Error")
        End If

        ' A Nothing target and no arguments suffice because Eval is Shared; the type name must
        ' match the class declared in strCode.
        methodResult = oCompilerResults.CompiledAssembly.GetType("MainClass").InvokeMember _
            ("Eval", BindingFlags.InvokeMethod, Nothing, Nothing, Nothing)

        MsgBox("method 2: " & methodResult)

    End Sub

End Class
