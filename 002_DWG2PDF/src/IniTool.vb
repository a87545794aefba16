' Reads and writes single values in INI files through the Windows kernel32 profile-string
' functions. Both shared methods take the section, key and file path on every call, so the class
' keeps no state between calls.
Imports System.Runtime.InteropServices
Imports System.Text
Public Class IniTool
    ' 写INI???据
    Private Declare Function WritePrivateProfileStringA Lib "kernel32" (<MarshalAs(UnmanagedType.LPStr)> ByVal AppName As String, _
     <MarshalAs(UnmanagedType.LPStr)> ByVal KeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal Value As String, <MarshalAs(UnmanagedType.LPStr)> ByVal FilePath As String) As Long
    ' ?取INI???据
    Private Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpApplicationName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpKeyName As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String) As Integer

    ' 写INI???据
    Public Shared Sub WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String, ByVal path As String)
        ' Passes the four strings straight to the ANSI Win32 function, which creates the section
        ' or key in the file at path when it is absent.
        WritePrivateProfileStringA(Section, Key, Value, path)
    End Sub
    ' ??取INI???据
    Public Shared Function GetString(ByVal Section As String, ByVal Key As String, ByVal path As String) As String
        Dim StrTemp As New System.Text.StringBuilder(1024)
        ' A missing file, section or key returns the empty default. The 1024-character buffer caps
        ' the result, so longer values come back cut short.
        GetPrivateProfileString(Section, Key, "", StrTemp, 1024, path)
        Return StrTemp.ToString
    End Function
End Class
