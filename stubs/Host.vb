' Stand-in for AutoCAD Civil 3D 2011: acad.exe, the console program that plays the host's part.
' "acad DRAWING [PLUGIN.dll ...]" opens the drawing file, loads each plug-in as NETLOAD does, runs
' the commands typed at "Command: " and saves the drawing to the same file at end of input.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime

Module Host
    Sub Main(args As String())
        Dim commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Dim instances As New Dictionary(Of Type, Object)
        Application.DocumentManager.MdiActiveDocument = New Document(Database.Open(args(0)))
        For Each path As String In args.Skip(1)
            Dim plugin As Assembly = Assembly.LoadFrom(path)
            ' Where the plug-in names its command classes, only those are looked at.
            Dim types As Type() = plugin.GetCustomAttributes(Of CommandClassAttribute)().Select(Function(a) a.Type).ToArray()
            If types.Length = 0 Then types = plugin.GetExportedTypes()
            For Each method As MethodInfo In types.SelectMany(Function(t) t.GetMethods())
                For Each command As CommandMethodAttribute In method.GetCustomAttributes(Of CommandMethodAttribute)()
                    commands(command.GlobalName) = method
                Next
            Next
        Next
        Do
            Console.Write(vbLf & "Command: ")
            Dim name As String = Console.ReadLine()?.Trim()
            Dim method As MethodInfo = Nothing
            If name Is Nothing Then Exit Do
            If name = "" Then Continue Do
            If Not commands.TryGetValue(name, method) Then
                Console.Write("Unknown command """ & name.ToUpper() & """.")
                Continue Do
            End If
            Try
                ' One instance of each command class runs its commands.
                If Not instances.ContainsKey(method.DeclaringType) Then
                    instances(method.DeclaringType) = Activator.CreateInstance(method.DeclaringType)
                End If
                method.Invoke(instances(method.DeclaringType), Nothing)
            Catch ex As TargetInvocationException
                Console.Write(ex.InnerException.GetType().FullName & ": " & ex.InnerException.Message)
            End Try
        Loop
        Console.WriteLine()
        HostApplicationServices.WorkingDatabase.SaveAs(args(0))
    End Sub
End Module
