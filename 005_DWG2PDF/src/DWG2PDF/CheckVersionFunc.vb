' Checks whether a newer version exists and, if the user agrees, hands over to an updater program.
' CheckVersionForUpdate asks AppCheck for a version result and shows a Yes/No box only when that
' result is positive. On Yes it calls FlushMemory, starts the updater and then kills its own
' process, so the updater runs alone.
Imports System
Imports AUTOCHECK
Imports System.Runtime.InteropServices
Imports System.Environment

Namespace DWG2PDF
Public Class CheckVersionFunc

    <DllImport("kernel32.dll")> _
    Private Shared Function SetProcessWorkingSetSize(ByVal process As IntPtr, ByVal minSize As Integer, ByVal maxSize As Integer) As Boolean
    End Function

    Public Shared Sub CheckVersionForUpdate(ByVal strPath As String, ByVal strXmlFileName As String, ByVal strStartUpdateFile As String, ByVal strMsgTitle As String, ByVal strMsgContext As String)
        Dim AppCheckObj As New AppCheck()
        ' Only a result greater than zero prompts the user; zero or a negative value returns
        ' without doing anything.
        Dim VersionResult As Integer = AppCheckObj.CheckVersionForAppRole(strPath, strXmlFileName)
        If (VersionResult > 0) Then
            Dim result As MsgBoxResult
            result = MsgBox(strMsgContext, MsgBoxStyle.YesNo, strMsgTitle)
            If (result = MsgBoxResult.Yes) Then

                ' 去掉内存里的dll文件
                FlushMemory()

                Dim psi As New ProcessStartInfo
                ' The path is joined by plain concatenation, so strPath must already end with a
                ' directory separator.
                psi.FileName = strPath + strStartUpdateFile
                psi.WindowStyle = ProcessWindowStyle.Normal
                Process.Start(psi)
                ' Kill ends the process at once, skipping normal shutdown. It runs only after
                ' Process.Start has returned.
                Process.GetCurrentProcess.Kill()
            End If
        End If
    End Sub


    Private Shared Sub FlushMemory()
        GC.Collect()
        GC.WaitForPendingFinalizers()
        If OSVersion.Platform = PlatformID.Win32NT Then
            ' Passing -1 for both sizes asks Windows to trim the working set, after the collection
            ' and finalizers above have freed what they can.
            SetProcessWorkingSetSize(Process.GetCurrentProcess.Handle, -1, -1)
        End If
    End Sub

End Class
End Namespace
