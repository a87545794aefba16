' Offers an update when a version check reports one: if the user agrees, the process trims its
' memory, starts the given updater program from strPath and then kills itself. If the check is not
' positive, or the user says No, nothing happens.
Imports System.Runtime.InteropServices


Public Class CheckVersionFunc
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" _
                      (ByVal process As IntPtr, _
                      ByVal minSize As Integer, _
                      ByVal maxSize As Integer) As Boolean


    Public Shared Sub CheckVersionForUpdate(ByVal strPath As String, ByVal strXmlFileName As String, ByVal strStartUpdateFile As String, ByVal strMsgTitle As String, ByVal strMsgContext As String)
        Dim objAppCheck As New AUTOCHECK.AppCheck
        Dim objMsgBoxResult As MsgBoxResult
        Dim objStartInfo As ProcessStartInfo

        ' Only a positive result from the check leads to the prompt; zero or a negative value
        ' returns silently.
        If objAppCheck.CheckVersionForAppRole(strPath, strXmlFileName) > 0 Then
            objMsgBoxResult = MsgBox(strMsgContext, MsgBoxStyle.YesNo, strMsgTitle)
            If objMsgBoxResult = MsgBoxResult.Yes Then
                'Kill主进程
                FlushMemory()
                objStartInfo = New ProcessStartInfo()
                ' strPath is joined by plain concatenation, so it must already end with a
                ' directory separator.
                objStartInfo.FileName = strPath + strStartUpdateFile
                objStartInfo.WindowStyle = ProcessWindowStyle.Normal
                Process.Start(objStartInfo)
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
            ' can; this is only done on NT-family platforms.
            SetProcessWorkingSetSize(Process.GetCurrentProcess.Handle, -1, -1)
        End If
    End Sub
End Class
