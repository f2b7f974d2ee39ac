' Stand-in for RegAsm.exe: there is no COM here, so nothing is registered. With /tlb (and no /u)
' it writes <name>.tlb beside the named assembly; it says what it did. A missing assembly is an
' error with a non-zero exit code.
Imports System.IO

Module RegAsm
    Function Main(ByVal args() As String) As Integer
        Dim assemblyPath As String = Nothing
        Dim unregister As Boolean = False
        Dim typeLibrary As Boolean = False
        For Each arg As String In args
            Select Case arg.ToLower()
                Case "/u", "/unregister"
                    unregister = True
                Case "/tlb"
                    typeLibrary = True
                Case Else
                    ' On Linux a path starts with / too, but an option holds no other /.
                    If Not arg.StartsWith("/") OrElse arg.IndexOf("/"c, 1) > 0 Then assemblyPath = arg
            End Select
        Next
        If assemblyPath Is Nothing OrElse Not File.Exists(assemblyPath) Then
            Console.Error.WriteLine("RegAsm : error : assembly '" & assemblyPath & "' not found")
            Return 100
        End If
        If unregister Then
            Console.WriteLine("RegAsm : " & assemblyPath & " unregistered")
        ElseIf typeLibrary Then
            Dim tlbPath As String = Path.ChangeExtension(Path.GetFullPath(assemblyPath), ".tlb")
            File.WriteAllText(tlbPath, "type library of " & Path.GetFileName(assemblyPath) & Environment.NewLine)
            Console.WriteLine("RegAsm : " & assemblyPath & " registered, type library written to " & tlbPath)
        Else
            Console.WriteLine("RegAsm : " & assemblyPath & " registered")
        End If
        Return 0
    End Function
End Module
