' Registers a plug-in DLL with each installed CAD release found under the local-machine registry
' after install, and removes those entries after uninstall. The AfterInstall handler writes
' per-release loader entries and deletes per-release install folders for releases that were not
' found. It then sets current-user autosave options for a PDF printer and imports a custom page
' size into every installed printer whose name matches a PDF printer. It ends by opening a web
' page. The uninstall handler reverses the registry and page-size steps. GetVersion is the shared
' key that ties registry release names to the year-named folders and DLL files.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.IO
Imports Microsoft.Win32
Imports PrinterSetting
Imports System.Environment
Imports System.Drawing.Printing


''' <summary>
''' RunInstaller(True) lets the .NET installer tooling find and run this class; all of the work is
''' done in the AfterInstall and AfterUninstall event handlers, not in overridden Install or
''' Uninstall methods.
''' </summary>
<RunInstaller(True)> _
Public Class InstallerFunc
    Inherits System.Configuration.Install.Installer

    'Installer 重写 Dispose，以清理组件列表。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base Dispose sits in Finally so that it still runs if disposing the component
        ' container throws.
        Try
            If disposing AndAlso Not (components Is Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Installer 是安装程序所必需的
    Private components As System.ComponentModel.IContainer

    '注意: 以下过程是安装程序所必需的。
    '可以使用安装程序修改它。
    '不要使用代码编辑器修改它。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

    Public Sub New()
        MyBase.New()

        '该调用是组件设计器所必需的。
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Maps a release key name to the year string used for the folder and the DLL name, e.g.
    ''' "R18.0" gives "2010", which leads to the loader path ...\2010\DWG2PDF2010.dll. Unknown names
    ''' give "", and both callers skip those keys, so only these seven releases are touched.
    ''' </summary>
    Private Function GetVersion(ByVal ver As String) As String
        Select Case ver
            Case "R16.2"
                Return "2006"
            Case "R17.0"
                Return "2007"
            Case "R17.1"
                Return "2008"
            Case "R17.2"
                Return "2009"
            Case "R18.0"
                Return "2010"
            Case "R18.1"
                Return "2011"
            Case "R18.2"
                Return "2012"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns True only if every step succeeded; any exception stops the rest of the work,
    ''' including the folder cleanup, and is shown in a message box.
    ''' </summary>
    Private Function CreateCADCommand() As Boolean
        Try
            Dim Parentkey As RegistryKey
            Dim acadkey() As String
            Dim Version As String
            Dim acadaccess() As String
            Dim Childkey As RegistryKey

            Dim cads As New List(Of String)

            ' If the CAD root key is absent, OpenSubKey returns Nothing and GetSubKeyNames throws,
            ' so the Catch reports the error and returns False.
            Parentkey = Registry.LocalMachine.OpenSubKey("Software\Autodesk\AutoCAD", False)
            acadkey = Parentkey.GetSubKeyNames

            Dim dll As String
            For Each key As String In acadkey
                ' Mono keeps registry key names in lower case ("r18.0"); upper case matches the list.
                Version = Me.GetVersion(key.ToUpper())
                If Version <> "" Then

                    Childkey = Registry.LocalMachine.OpenSubKey("Software\Autodesk\AutoCAD\" & key, False)
                    acadaccess = Childkey.GetSubKeyNames
                    For Each access As String In acadaccess

                        ' A release is recorded once, no matter how many profile subkeys it has;
                        ' the cleanup loop below relies on this list.
                        If Not cads.Contains(Version) Then
                            cads.Add(Version)
                        End If

                        ' The target directory comes from the installer context. A missing
                        ' parameter makes ToString throw, and an empty value makes Substring throw
                        ' on Length - 1.
                        dll = Context.Parameters("targetdir").ToString.Trim
                        ' Collapses doubled separators so the trailing-separator test sees a
                        ' single one, e.g. "C:\App\\" becomes "C:\App\", then
                        ' "C:\App\2010\DWG2PDF2010.dll".
                        dll = dll.Replace("\\", "\")
                        If dll.Substring(dll.Length - 1, 1) = "\" Then
                            dll = dll + Version + "\DWG2PDF" + Version + ".dll"
                        Else
                            dll = dll + "\" + Version + "\DWG2PDF" + Version + ".dll"
                        End If
                        ' Registry.SetValue creates any missing keys along the path, so the
                        ' Applications\DWG2PDF key and its Commands subkey appear under every
                        ' profile subkey of the release. The Commands value maps the command name
                        ' to a class and method name.
                        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Autodesk\AutoCAD\" & key & "\" & access & "\Applications\DWG2PDF", "MANAGED", 1, RegistryValueKind.DWord)
                        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Autodesk\AutoCAD\" & key & "\" & access & "\Applications\DWG2PDF", "LOADCTRLS", 2, RegistryValueKind.DWord)
                        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Autodesk\AutoCAD\" & key & "\" & access & "\Applications\DWG2PDF", "LOADER", dll, RegistryValueKind.String)
                        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Autodesk\AutoCAD\" & key & "\" & access & "\Applications\DWG2PDF", "DESCRIPTION", "DWG2PDF", RegistryValueKind.String)
                        Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Autodesk\AutoCAD\" & key & "\" & access & "\Applications\DWG2PDF\Commands", "DWG2PDF", "DWG2PDF.DWG2PDF_Commands.DWG2PDFCommand", RegistryValueKind.String)

                    Next
                    Childkey.Close()
                End If
            Next
            Parentkey.Close()

            For ver As Integer = 2006 To 2012
                If Not cads.Contains(ver.ToString) Then
                    ' Per-version folders whose CAD version was not found are removed. The list
                    ' was filled only for versions that had at least one subkey. The folder is
                    ' joined as the loader's is, with one separator.
                    DeletePath(Context.Parameters("targetdir").ToString.Trim.TrimEnd("\"c) + "\" + ver.ToString)
                End If
            Next


            Return True
        Catch ex As Exception
            MsgBox("安装过程出现异常，有些功能可能无法使用：" & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "警告")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Mirrors CreateCADCommand over the same releases and profiles. Errors are swallowed, and the
    ''' False result is ignored by the caller.
    ''' </summary>
    Private Function DeleteCADCommand() As Boolean
        Try

            Dim Parentkey As RegistryKey
            Dim acadkey() As String
            Dim Version As String
            Dim acadaccess() As String
            Dim Childkey As RegistryKey, curkey As RegistryKey

            Parentkey = Registry.LocalMachine.OpenSubKey("Software\Autodesk\AutoCAD", False)
            acadkey = Parentkey.GetSubKeyNames

            For Each key As String In acadkey
                Version = Me.GetVersion(key.ToUpper())
                If Version <> "" Then

                    Childkey = Registry.LocalMachine.OpenSubKey("Software\Autodesk\AutoCAD\" & key, False)
                    acadaccess = Childkey.GetSubKeyNames
                    For Each access As String In acadaccess

                        ' The key is first opened read-only to test whether it exists. It is
                        ' deleted only when it has subkeys, such as the Commands key written at
                        ' install. The parent Applications key is then reopened writable, because
                        ' DeleteSubKeyTree needs write access.
                        curkey = Registry.LocalMachine.OpenSubKey("Software\Autodesk\AutoCAD\" & key & "\" & access & "\Applications\DWG2PDF", False)
                        If curkey IsNot Nothing Then
                            If curkey.GetSubKeyNames.Length > 0 Then
                                Dim regkey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Autodesk\AutoCAD\" & key & "\" & access & "\Applications", True)
                                regkey.DeleteSubKeyTree("DWG2PDF")
                                regkey.Close()
                            End If
                            curkey.Close()
                        End If
                    Next
                    Childkey.Close()
                End If
            Next
            Parentkey.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes recursively and ignores every error, so a missing or locked folder never stops the
    ''' caller.
    ''' </summary>
    Private Sub DeletePath(ByVal paths As String)
        Try
            If Directory.Exists(paths) Then
                Directory.Delete(paths, True)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DeleteFile(ByVal filename As String)
        Try
            Dim fi As New FileInfo(filename)
            If fi.Exists Then
                fi.Delete()
            End If
        Catch ex As Exception

        End Try
    End Sub

     
    ''' <summary>
    ''' CAD registration runs first, and its result is ignored. The later steps run even if it
    ''' fails.
    ''' </summary>
    Private Sub InstallerFunc_AfterInstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterInstall
        CreateCADCommand()

        Try
            Dim subkey As Microsoft.Win32.RegistryKey
            ' If the printer's key is missing, subkey is Nothing and SetValue throws. The message
            ' box shows the error and the folder creation below is skipped.
            subkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\PDFCreator\Program", True)
            ''启用高级保存，自动保存PDF文档，不再弹出打印设置窗口
            subkey.SetValue("AutosaveDirectory", "<MyFiles>\PDFCreator\")
            subkey.SetValue("AutosaveFilename", "<DocumentFilename>")
            subkey.SetValue("UseAutosaveDirectory", "1")
            subkey.SetValue("UseAutosave", "1")
            subkey.Close()

            Dim autopath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\PDFCreator"
            If Not Directory.Exists(autopath) Then
                Directory.CreateDirectory(autopath)
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' InstalledPrinters is a shared property; the PrintDocument is only created and disposed
        ' around the loop. Errors from Import are not caught here and leave the handler.
        Dim aPrintDoc As New PrintDocument
        Dim aPrinterSettings As PrinterSettings = aPrintDoc.PrinterSettings
        For Each print As String In PrinterSettings.InstalledPrinters
            ' Matching is case-insensitive through ToLower, and a printer that matches several
            ' substrings is still imported once.
            If print.ToLower.Contains("pdffactory") Or print.ToLower.Contains("adobe") Or print.ToLower.Contains("pdfcreator") Then
                ' The same fixed identifier is passed to Remove at uninstall, so both calls must
                ' keep it identical.
                CustomPageSize.Import("041791D7-588C-4900-A24D-344916DDD40E", print)
            End If
        Next
        aPrintDoc.Dispose()

        ' Opens the product web page through xdg-open once the other steps are done.
        Process.Start("xdg-open", "http://www.product-site.example/install.aspx?pid=1")
    End Sub

    ''' <summary>
    ''' Undoes the install steps in the same order: registry entries first, then the page size on
    ''' each matching printer, then a web page.
    ''' </summary>
    Private Sub InstallerFunc_AfterUninstall(ByVal sender As Object, ByVal e As System.Configuration.Install.InstallEventArgs) Handles Me.AfterUninstall
        DeleteCADCommand()

        Dim aPrintDoc As New PrintDocument
        Dim aPrinterSettings As PrinterSettings = aPrintDoc.PrinterSettings
        For Each print As String In PrinterSettings.InstalledPrinters
            If print.ToLower.Contains("pdffactory") Or print.ToLower.Contains("adobe") Or print.ToLower.Contains("pdfcreator") Then
                CustomPageSize.Remove("041791D7-588C-4900-A24D-344916DDD40E", print)
            End If
        Next
        aPrintDoc.Dispose()

        Process.Start("xdg-open", "http://www.product-site.example/Uninstall.aspx?pid=1 ")
    End Sub

    ''' <summary>
    ''' The vendor key is opened read-only only to list its version subkeys. The writes use full
    ''' paths through Registry.SetValue, which creates missing keys and stores the Integer values as
    ''' DWORDs. If the root key is missing, the error is swallowed.
    ''' </summary>
    Private Sub SetPDFFactoryInfo()
        Try
            Dim subkey As Microsoft.Win32.RegistryKey
            Dim strs() As String
            subkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\FinePrint Software", False)
            strs = subkey.GetSubKeyNames
            For Each str As String In strs
                '禁用自动保存PDF文档  HKEY_CURRENT_USER\Software\FinePrint Software\pdfFactory\4.00\FinePrinters\pdfFactory Pro\AutoSave
                '禁用不再询问窗体  HKEY_CURRENT_USER\Software\FinePrint Software\pdfFactory\4.00\FinePrinters\pdfFactory Pro\PrinterDriverData\ShowDlg
                '自动打开查看  HKEY_CURRENT_USER\Software\FinePrint Software\pdfFactory\4.00\FinePrinters\pdfFactory Pro\PrinterDriverData\PdfAction 不启用
                Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\FinePrint Software\" + str + "\FinePrinters\pdfFactory Pro", "AutoSave", 0)
                Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\FinePrint Software\" + str + "\FinePrinters\pdfFactory Pro\PrinterDriverData", "PdfAction", 0)
                Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\FinePrint Software\" + str + "\FinePrinters\pdfFactory Pro\PrinterDriverData", "ShowDlg", 2)
            Next
            subkey.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub SetAdobePDFInfo()
        Try
            Dim subkey As Microsoft.Win32.RegistryKey, keyname As String
            Dim keys() As String
            Dim i As Long

            Dim maxnum As Integer, strs() As String
            Dim pdfkey As Microsoft.Win32.RegistryKey, pdfatr As Integer

            Dim defaultpath As String

            subkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Adobe\Acrobat Distiller", False)
            keys = subkey.GetSubKeyNames
            For Each keyname In keys
                ' Reads the folder key's default value, falling back to 0. A missing key returns
                ' Nothing, which converts to 0, so such versions also enter the branch.
                i = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Adobe\Acrobat Distiller\" & keyname & "\AdobePDFOutputFolder", "", 0)
                If i < 2 Then
                    maxnum = 1
                    pdfkey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Adobe\Acrobat Distiller\" & keyname & "\AdobePDFOutputFolder")
                    ' Finds the highest numeric value name, starting from 1. Names that are not
                    ' numbers, including the empty default name, count as 0. Example: names "",
                    ' "1" and "3" give 3, then 4 after the increment.
                    strs = pdfkey.GetValueNames()
                    For Each str As String In strs
                        pdfatr = 0
                        Integer.TryParse(str, pdfatr)
                        If maxnum < pdfatr Then
                            maxnum = pdfatr
                        End If
                    Next
                    pdfkey.Close()
                    maxnum += 1

                    defaultpath = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
                    ' Right adds a separator only when one is missing, so the folder is always
                    ' Documents\PDFFiles with a single separator.
                    If Not Right(defaultpath, 1) = "\" Then
                        defaultpath = defaultpath & "\"
                    End If
                    defaultpath = defaultpath & "PDFFiles"
                    If Not Directory.Exists(defaultpath) Then
                        Directory.CreateDirectory(defaultpath)
                    End If

                    ' Adds a new numbered entry that points to the folder, then sets the default
                    ' value to that number. A later run sees a default of 2 or more and skips the
                    ' version.
                    Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Adobe\Acrobat Distiller\" & keyname & "\AdobePDFOutputFolder", maxnum.ToString, defaultpath)
                    Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Adobe\Acrobat Distiller\" & keyname & "\AdobePDFOutputFolder", "", maxnum)
                End If
            Next
            subkey.Close()

            '禁用ADobe Acrobat 7 弹出文档查看窗体
            'HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\Adobe PDF\PrinterDriverData\ViewPrintOutput
            Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\Adobe PDF\PrinterDriverData", "ViewPrintOutput", 0)

            '禁用AdobeAcrobat7 覆盖确认
            'HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\Adobe PDF\PrinterDriverData\AskToReplacePDF
            Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows NT\CurrentVersion\Print\Printers\Adobe PDF\PrinterDriverData", "AskToReplacePDF", 0)

        Catch ex As Exception

        End Try

    End Sub

End Class
