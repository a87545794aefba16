' Checks whether an update is available and, if the user agrees, starts the updater program and
' ends the current process at once. The check is delegated to AUTOCHECK.AppCheck. Before
' launching, memory is reclaimed and, on NT platforms, the working set is trimmed.
Namespace DWG2PDF
Public Class CheckVersionFunc
    Public Shared Sub CheckVersionForUpdate(ByVal strPath As String, ByVal strXmlFileName As String, ByVal strStartUpdateFile As String, ByVal strMsgTitle As String, ByVal strMsgContext As String)
        Dim AppCheckObj As New AUTOCHECK.AppCheck
        ' Only a positive result counts as an available update; zero or a negative value returns
        ' without asking the user.
        If AppCheckObj.CheckVersionForAppRole(strPath, strXmlFileName) > 0 Then
            Dim uMsgResult As MsgBoxResult = MsgBox(strMsgContext, MsgBoxStyle.YesNo, strMsgTitle)
            If uMsgResult = MsgBoxResult.Yes Then
                FlushMemory()
                Dim psi As New ProcessStartInfo
                ' The folder and file name are joined directly, so strPath must already end with a
                ' directory separator.
                psi.FileName = strPath & strStartUpdateFile
                psi.WindowStyle = ProcessWindowStyle.Normal
                Process.Start(psi)
                ' Kill ends the process abruptly, so no later cleanup or Finally blocks in this
                ' process run.
                Process.GetCurrentProcess.Kill()
            Else
                Exit Sub
            End If
        Else
            Exit Sub
        End If
    End Sub
    Private Shared Sub FlushMemory()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then
            ' Passing -1 for both sizes asks Windows to trim the process working set as far as it
            ' can.
            SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, -1, -1)
        End If
    End Sub
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" _
        (ByVal process As IntPtr, ByVal minSize As Integer, ByVal maxSize As Integer) As Boolean
End Class
End Namespace
