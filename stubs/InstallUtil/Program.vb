' Stands in for the .NET Framework's installutil: runs the installers of an assembly (the classes
' marked RunInstaller(True)) and keeps the state they save in ASSEMBLY.InstallState, so that
' /uninstall hands them back what Install saved. Mono's own installutil keeps no state between the
' two, so an uninstall there removes nothing.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Runtime.Serialization.Formatters.Binary

Module Program
    Function Main(args As String()) As Integer
        Dim uninstall = args.Any(Function(a) a.ToLowerInvariant() = "/uninstall" OrElse a.ToLowerInvariant() = "/u")
        Dim path = IO.Path.GetFullPath(args.Last())
        Dim stateFile = IO.Path.ChangeExtension(path, ".InstallState")
        Dim installers = Reflection.Assembly.LoadFrom(path).GetTypes().
            Where(Function(t) t.GetCustomAttributes(GetType(RunInstallerAttribute), False).Cast(Of RunInstallerAttribute)().Any(Function(a) a.RunInstaller)).
            Select(Function(t) CType(Activator.CreateInstance(t), Installer)).ToList()
        ' One saved state for each installer, in their order.
        Dim states As New ArrayList()
        Dim formatter As New BinaryFormatter()
        If uninstall AndAlso IO.File.Exists(stateFile) Then
            Using stream = IO.File.OpenRead(stateFile)
                states = CType(formatter.Deserialize(stream), ArrayList)
            End Using
        End If
        For i = 0 To installers.Count - 1
            installers(i).Context = New InstallContext()
            If uninstall Then
                installers(i).Uninstall(If(i < states.Count, CType(states(i), IDictionary), New Hashtable()))
            Else
                Dim state As New Hashtable()
                installers(i).Install(state)
                installers(i).Commit(state)
                states.Add(state)
            End If
        Next
        If uninstall Then
            IO.File.Delete(stateFile)
        Else
            Using stream = IO.File.Create(stateFile)
                formatter.Serialize(stream, states)
            End Using
        End If
        Return 0
    End Function
End Module
