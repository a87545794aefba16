' Plain stand-in for the CAD host program: loads a plug-in the host's way, starts with Drawing1.dwg,
' opens the drawings named, then runs the commands typed on standard input until QUIT.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime

Public Module Host
    Private ReadOnly commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly instances As New Dictionary(Of Type, Object)
    Private ReadOnly apps As New List(Of IExtensionApplication)

    <STAThread>
    Public Function Main(args As String()) As Integer
        If args.Length = 0 Then
            Console.WriteLine("usage: acad PLUGIN.dll [DRAWING ...]")
            Return 1
        End If
        LoadPlugin(args(0))
        For Each dwg In args.Skip(1)
            Try
                Application.DocumentManager.Open(dwg, False)
            Catch ex As System.Exception
                Console.WriteLine("Cannot open " & dwg & ": " & ex.Message)
            End Try
        Next
        Do
            Console.Write("Command: ")
            Dim line = Console.ReadLine()
            If line IsNot Nothing AndAlso Console.IsInputRedirected Then Console.WriteLine(line)
            If line Is Nothing OrElse line.Trim().ToUpperInvariant() = "QUIT" Then Exit Do
            RunCommand(line)
        Loop
        Quit()
        Return 0
    End Function

    ''' <summary>Loads the plug-in: the class named by its ExtensionApplication attribute (else the first
    ''' IExtensionApplication class) gets Initialize; the commands come from the classes named by its
    ''' CommandClass attributes, else from every class.</summary>
    Public Function LoadPlugin(path As String) As Assembly
        Dim asm = Assembly.LoadFrom(IO.Path.GetFullPath(path))
        ' Like the CAD host, the plug-in's own folder serves the assemblies it needs.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve,
            Function(s, e)
                Dim file = IO.Path.Combine(IO.Path.GetDirectoryName(asm.Location), New AssemblyName(e.Name).Name & ".dll")
                Return If(IO.File.Exists(file), Assembly.LoadFrom(file), Nothing)
            End Function
        Dim appType = asm.GetCustomAttributes(Of ExtensionApplicationAttribute)().Select(Function(a) a.Type).FirstOrDefault()
        If appType Is Nothing Then appType = asm.GetTypes().FirstOrDefault(Function(t) GetType(IExtensionApplication).IsAssignableFrom(t) AndAlso Not t.IsAbstract)
        If appType IsNot Nothing Then
            Dim app = CType(Activator.CreateInstance(appType), IExtensionApplication)
            apps.Add(app)
            app.Initialize()
        End If
        Dim classes = asm.GetCustomAttributes(Of CommandClassAttribute)().Select(Function(a) a.Type).ToList()
        If classes.Count = 0 Then classes = asm.GetTypes().ToList()
        For Each t In classes
            For Each m In t.GetMethods()
                For Each a In m.GetCustomAttributes(Of CommandMethodAttribute)()
                    commands(a.GlobalName) = m
                Next
            Next
        Next
        Return asm
    End Function

    ''' <summary>Runs one command line: a command name or a menu macro (Chr(3)s, a leading "_" and the
    ''' trailing space dropped), then the strings the command sent to the command line.
    ''' Returns True when the command is known and ended without an error.</summary>
    Public Function RunCommand(line As String) As Boolean
        Dim text = line.Replace(ChrW(3), "").Trim()
        Dim name = text.Split(" "c, ControlChars.Cr, ControlChars.Lf)(0)
        If name.StartsWith("_") Then name = name.Substring(1)
        Dim ok = commands.ContainsKey(name)
        If ok Then
            Dim m = commands(name)
            Dim target As Object = Nothing
            If Not m.IsStatic AndAlso Not instances.TryGetValue(m.DeclaringType, target) Then
                target = Activator.CreateInstance(m.DeclaringType)
                instances(m.DeclaringType) = target
            End If
            Try
                m.Invoke(target, Nothing)
            Catch ex As TargetInvocationException
                ok = False
                Console.WriteLine("Error in command " & name.ToUpperInvariant() & ": " & ex.InnerException.Message)
            End Try
        ElseIf name <> "" Then
            Console.WriteLine("Unknown command """ & name.ToUpperInvariant() & """." &
                If(text.IndexOfAny({" "c, ControlChars.Cr, ControlChars.Lf}) < 0, "", " Not carried out: """ & text.Replace(vbCr, "\r").Replace(vbLf, "\n") & """"))
        End If
        Do While Application.CommandQueue.Count > 0
            RunCommand(Application.CommandQueue.Dequeue())
        Loop
        Return ok
    End Function

    ''' <summary>Ends the session: every loaded plug-in gets Terminate.</summary>
    Public Sub Quit()
        For Each app In apps
            app.Terminate()
        Next
        apps.Clear()
    End Sub
End Module
