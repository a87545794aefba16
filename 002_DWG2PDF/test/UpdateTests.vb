' The update check, from the first DWG2PDF run and from the dialogs' settings control (AppRole.UC_Set).
Imports System.Net
Imports DWG2PDF
Imports DWG2PDF.DWG2PDF

''' <summary>
''' Tests the update check by rewriting the version file beside the plug-in so its update address
''' points at a local port. There a listener answers every request with a given version, or nothing
''' listens when no version is given. The tests then run the DWG2PDF command in-process, a real host
''' process, or a click on a dialog's settings control, and compare the message-box texts that
''' Dialogs records with the expected prompt. UpdateServer must be disposed so the shipped file is
''' written back.
''' </summary>
Public Class UpdateTests
    Private Const Ask As String = "当前程序已经有新版本，更新前请将当前窗口中的文件进行保存。点击确定进行更新？"
    ''' <summary>
    ''' Whether this log exists afterwards tells whether the updater was started.
    ''' </summary>
    Private Shared ReadOnly UpdaterLog As String = Path.Combine(PlugInDir, "BRAVETIXAutoUpdate.log")

    ' Points BRAVETIXVersion.xml beside the plug-in at a free port on 127.0.0.1, where the server's version file
    ' gives the version (no server when Nothing); puts the file back on Dispose.
    Private Class UpdateServer
        Implements IDisposable
        Private ReadOnly Xml As String = Path.Combine(PlugInDir, "BRAVETIXVersion.xml")
        ''' <summary>
        ''' The file is read at construction, before the rewrite, so that Dispose can write the
        ''' original back.
        ''' </summary>
        Private ReadOnly Shipped As String = File.ReadAllText(Xml)
        Private ReadOnly Server As New HttpListener

        Public Sub New(version As String)
            ' Port 0 lets the system pick a free port, and the listener is stopped right after so
            ' that HttpListener can take the same port.
            Dim free As New Sockets.TcpListener(IPAddress.Loopback, 0)
            free.Start()
            Dim url = "http://127.0.0.1:" & CType(free.LocalEndpoint, IPEndPoint).Port & "/"
            free.Stop()
            ' Only the update address in the shipped file changes; the rest of the file stays as
            ' shipped.
            File.WriteAllText(Xml, Shipped.Replace("http://127.0.0.1:8765/", url))
            ' With no version nothing listens at the rewritten address, so the check's request
            ' fails; the last settings-control case expects the network-failure message for this.
            If version Is Nothing Then Return
            Server.Prefixes.Add(url)
            Server.Start()
            Dim body = Text.Encoding.UTF8.GetBytes("<Version><Current>" & version & "</Current></Version>")
            ' Every request gets the same small version document, whatever its path.
            Dim serve As New Threading.Thread(Sub()
                                                   While Server.IsListening
                                                       Try
                                                           ' GetContext blocks until a request comes. Once
                                                           ' Dispose closes the listener it throws
                                                           ' HttpListenerException, which is swallowed so that
                                                           ' the loop sees IsListening false and ends.
                                                           Dim ctx = Server.GetContext()
                                                           ctx.Response.OutputStream.Write(body, 0, body.Length)
                                                           ctx.Response.Close()
                                                       Catch ex As HttpListenerException
                                                       End Try
                                                   End While
                                               End Sub) With {.IsBackground = True}
            serve.Start()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Server.IsListening Then Server.Close()
            ' The file is written back even when no server was started, since it was rewritten in
            ' both cases.
            File.WriteAllText(Xml, Shipped)
        End Sub
    End Class

    ''' <summary>
    ''' 9.9.9 must bring up the update prompt and 3.3.5 no message at all. In both cases the No
    ''' answer must leave the updater unstarted, which the missing log shows.
    ''' </summary>
    <Theory>
    <InlineData("9.9.9", Ask)>
    <InlineData("3.3.5", Nothing)>
    Public Sub FirstRunAsksOnlyForANewerVersionAndNoGoesOn(version As String, asked As String)
        File.Delete(UpdaterLog)
        Using server As New UpdateServer(version), d As New Dialogs(DialogResult.No)
            Call New DWG2PDF_Commands().DWG2PDFCommand()
            Assert.Equal(If(asked Is Nothing, New String() {}, {asked}), d.Texts)
        End Using
        Assert.False(File.Exists(UpdaterLog))
    End Sub

    <Fact>
    Public Sub YesStartsTheUpdaterBesideThePlugInAndEndsTheHost()
        File.Delete(UpdaterLog)
        Using server As New UpdateServer("9.9.9")
            ' The host runs as a separate process under mono, with standard input redirected so
            ' that the command can be typed into it.
            Dim host = Process.Start(New ProcessStartInfo("mono", "acad.exe DWG2PDF.dll") With {
                .WorkingDirectory = PlugInDir, .UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
            host.StandardInput.WriteLine("DWG2PDF")
            ' The user clicks Yes in the host's message box, once it is there.
            For i = 1 To 80
                If host.HasExited Then Exit For
                Process.Start("sh", "-c ""w=$(xdotool search --name '^Yes$' | head -1); [ -n ""$w"" ] && xdotool mousemove --window $w 10 10 click 1""").WaitForExit(5000)
                Threading.Thread.Sleep(250)
            Next
            Dim ended = host.WaitForExit(5000)
            ' A host still running after 5 s is killed so that it does not outlive the test, and
            ' the assertion then fails.
            If Not ended Then host.Kill()
            Assert.True(ended)
            ' A non-zero exit code is expected once the update has ended the host.
            Assert.NotEqual(0, host.ExitCode)
        End Using
        Assert.StartsWith("BRAVETIXAutoUpdate started", WaitFor(UpdaterLog))
        File.Delete(UpdaterLog)
    End Sub

    <Theory>
    <InlineData(GetType(BRAVETIX_FrmAds), "9.9.9", Ask)>
    <InlineData(GetType(BRAVETIX_FrmNoAds), "3.3.5", "当前已经是最新版本!")>
    <InlineData(GetType(BRAVETIX_FrmNoAds), Nothing, "网络访问失败，请重新尝试!")>
    Public Sub TheSettingsControlChecksForAnUpdate(formType As Type, version As String, answer As String)
        Using server As New UpdateServer(version), d As New Dialogs(DialogResult.No), frm = Filled(formType)
            frm.Show()
            Click(frm, "UC_Set1")
            frm.Close()
            ' Dialogs disposed unclosed by other tests still listen to UC_Set and may answer too.
            Assert.Equal({answer}, d.Texts.Distinct())
        End Using
    End Sub
End Class
