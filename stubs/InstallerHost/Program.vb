' Stand-in for the Windows installer's part that runs the custom actions of an installer class
' (the host that calls Install or Uninstall with the setup's /targetdir). Usage:
'   InstallerHost [/u] /targetdir=DIR\ ASSEMBLY.dll
' Loads ASSEMBLY, creates each RunInstaller(True) Installer in it with an InstallContext holding
' the /name=value options, and raises Before<phase>, <phase> and After<phase> for Install, or
' with /u for Uninstall. Mono's Installer.Install and Uninstall are empty and raise no events, so
' the protected On... methods are called here. Mono's InstallContext keeps the "/" in option names
' and lower-cases their values, so the options are put into Parameters here as they were given.
' An exception in a custom action ends the run with its message and exit code 1, as the Windows
' installer ends a setup with an error.
Public Module Program
    Public Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: InstallerHost [/u] /targetdir=DIR\ ASSEMBLY.dll")
            Return 1
        End If
        Dim phase As String = If(Array.IndexOf(args, "/u") >= 0, "Uninstall", "Install")
        Dim context As New InstallContext()
        For Each arg As String In args
            Dim i As Integer = arg.IndexOf("="c)
            If arg.StartsWith("/") AndAlso i > 0 Then context.Parameters(arg.Substring(1, i - 1)) = arg.Substring(i + 1)
        Next
        For Each t As Type In Assembly.LoadFrom(args(args.Length - 1)).GetTypes()
            Dim run As RunInstallerAttribute = Attribute.GetCustomAttribute(t, GetType(RunInstallerAttribute))
            If run IsNot Nothing AndAlso run.RunInstaller AndAlso GetType(Installer).IsAssignableFrom(t) Then
                Dim inst As Installer = Activator.CreateInstance(t)
                inst.Context = context
                Dim state As New Hashtable()
                Try
                    For Each name As String In {"OnBefore" & phase, phase, "OnAfter" & phase}
                        GetType(Installer).GetMethod(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).Invoke(inst, {state})
                    Next
                Catch ex As TargetInvocationException
                    Console.WriteLine(phase & " failed in " & t.FullName & ": " & ex.InnerException.ToString())
                    Return 1
                End Try
                Console.WriteLine(phase & " ran for " & t.FullName & " (targetdir=" & context.Parameters("targetdir") & ")")
                inst.Dispose()
            End If
        Next
        Return 0
    End Function
End Module
