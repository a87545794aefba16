' Stand-in for the maker's auto-updater (BRAVETIXAutoUpdate.exe), which the update check starts
' beside the plug-in before it ends the CAD host. It only reports that it was started: it prints
' its arguments and working folder and appends the same line to BRAVETIXAutoUpdate.log beside itself.
Module Program
    Sub Main(ByVal args As String())
        Dim line As String = "BRAVETIXAutoUpdate started; arguments: [" & String.Join(" ", args) & "]; working folder: " & Environment.CurrentDirectory
        Console.WriteLine(line)
        File.AppendAllText(Path.ChangeExtension(Reflection.Assembly.GetExecutingAssembly().Location, "log"), line & Environment.NewLine)
    End Sub
End Module
