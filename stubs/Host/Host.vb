' Stand-in for the host program AutoCAD, to start the plug-in by hand. It opens a new drawing in
' the AutoCAD stand-in, loads DrasaRex.dll, finds its commands through the CommandClass and
' CommandMethod attributes, and runs each command name typed on standard input; the commands'
' prompts read the same input. Not AutoCAD: it draws nothing.
Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

Module Host
    Sub Main()
        Core.Application.DocumentManager.Add("")
        Dim plugin As Assembly = Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DrasaRex.dll"))
        Dim commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        For Each commandClass As CommandClassAttribute In plugin.GetCustomAttributes(GetType(CommandClassAttribute), False)
            For Each method As MethodInfo In commandClass.Type.GetMethods(BindingFlags.Public Or BindingFlags.Static)
                For Each command As CommandMethodAttribute In method.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                    commands(command.GlobalName) = method
                Next
            Next
        Next
        Console.WriteLine("Commands: " & String.Join(", ", commands.Keys))

        Do
            Console.Write("Command: ")
            Dim typed As String = Console.ReadLine()
            If typed Is Nothing Then Exit Do
            Dim method As MethodInfo = Nothing
            If commands.TryGetValue(typed.Trim(), method) Then
                method.Invoke(Nothing, Nothing)
            ElseIf typed.Trim() <> "" Then
                Console.WriteLine("Unknown command: " & typed)
            End If
        Loop
    End Sub
End Module
