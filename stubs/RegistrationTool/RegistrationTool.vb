' Stand-in for the assembly registration tool of Windows, which these machines lack. It does only
' the part that reaches this project's code: it calls the ComRegisterFunction of each type in the
' assembly with that type, or with /u each ComUnregisterFunction.
' Usage: RegistrationTool.exe <assembly> [/u]
Imports System.Reflection
Imports System.Runtime.InteropServices

Module RegistrationTool

    Sub Main(ByVal args() As String)
        Dim attribute As Type = If(args.Contains("/u"), GetType(ComUnregisterFunctionAttribute), GetType(ComRegisterFunctionAttribute))
        For Each t As Type In Assembly.LoadFrom(args(0)).GetTypes()
            For Each method As MethodInfo In t.GetMethods(BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
                If method.IsDefined(attribute, False) Then
                    method.Invoke(Nothing, New Object() {t})
                    Console.WriteLine(If(args.Contains("/u"), "Unregistered ", "Registered ") & t.FullName)
                End If
            Next
        Next
    End Sub

End Module
