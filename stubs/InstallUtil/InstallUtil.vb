' Stand-in for the installer host (installutil). Mono's installutil never sets Installer.Context,
' and Mono's InstallContext parses no parameters; this does that host's part and no more: it
' creates each RunInstaller(True) installer of the assembly it is given, sets
' Context.Parameters("assemblypath") to that assembly's full path, and calls Install.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Reflection

Module InstallUtil
    Function Main(ByVal args() As String) As Integer
        If args.Length <> 1 Then
            Console.WriteLine("Usage: InstallUtil.exe <assembly>")
            Return 1
        End If
        Dim path As String = System.IO.Path.GetFullPath(args(0))
        For Each t As Type In Assembly.LoadFrom(path).GetTypes()
            Dim mark As RunInstallerAttribute = Attribute.GetCustomAttribute(t, GetType(RunInstallerAttribute))
            If mark IsNot Nothing AndAlso mark.RunInstaller AndAlso GetType(Installer).IsAssignableFrom(t) Then
                Dim setup As Installer = Activator.CreateInstance(t)
                setup.Context = New InstallContext()
                setup.Context.Parameters("assemblypath") = path
                setup.Install(New Hashtable)
            End If
        Next
        Return 0
    End Function
End Module
