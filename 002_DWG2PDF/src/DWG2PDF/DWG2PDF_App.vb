' Adds a menu entry and a toolbar button to AutoCAD's "acad" menu group when the extension loads,
' and both run the _DWG2PDF command. Each popup, menu item, toolbar and button is first looked up
' by its name or label. It is created only if it is missing, so loading the extension again reuses
' the existing entries instead of adding duplicates. Any failure along the way is caught and shown
' in an AutoCAD alert.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports System.Runtime.InteropServices
Imports System.IO

Namespace DWG2PDF
Public Class DWG2PDF_App
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    ''' <summary>
    ''' AutoCAD calls this when the assembly is loaded. Everything here works through the COM menu
    ''' and toolbar objects.
    ''' </summary>
    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        Const MAXMENU = "PYC工具(&P)"
        Const MINMENU = "DWG批转PDF工具(&T)"
        Const MININCOMMAND = "_DWG2PDF "
        Const MINTOOLBAR = "PYC工具"
        Const MININBUTTON = "DWG批转PDF工具"
        Const MININBUTTONMSG = "DWG批转PDF工具"
        Const PICTURE_NAME = "DWG2PDF.ico"
        Try
            ' 创建菜单实体
            Dim theApp As AcadApplication = Application.AcadApplication
            Dim mnuGrps As AcadMenuGroup
            ' If the "acad" group is missing, Item throws and the catch below reports it.
            mnuGrps = theApp.MenuGroups.Item("acad")
            '在菜单中添加额外的一个pop菜单
            Dim intA As Integer
            Dim blnMenuFound As Boolean = False
            Dim mnuPopThis As AcadPopupMenu
            For intA = 0 To mnuGrps.Menus.Count - 1
                If mnuGrps.Menus.Item(intA).Name = MAXMENU Then
                    blnMenuFound = True
                    mnuPopThis = mnuGrps.Menus.Item(intA)
                    Exit For
                End If
            Next
            If Not blnMenuFound Then
                mnuPopThis = mnuGrps.Menus.Add(MAXMENU)
            End If
            '增加菜单项
            blnMenuFound = False
            Dim mnuThisMenuItem As AcadPopupMenuItem
            For Each mnuThisMenuItem In mnuPopThis
                If mnuThisMenuItem.Label = MINMENU Then
                    blnMenuFound = True
                    Exit For
                End If
            Next
            ' The two Chr(3) characters act as Ctrl+C, cancelling any active command first. The
            ' trailing space in the command string acts as Enter.
            Dim strCommand As String = Chr(3) & Chr(3) & MININCOMMAND
            If Not blnMenuFound Then
                mnuThisMenuItem = mnuPopThis.AddMenuItem(1, MINMENU, strCommand)
            End If
            If mnuPopThis.OnMenuBar = False Then
                ' The popup is inserted before the last menu bar entry. For example, with 10
                ' entries it goes at index 9.
                mnuPopThis.InsertInMenuBar(theApp.MenuBar.Count - 1)
            End If
            '创建工具栏
            Dim tlbTest As AcadToolbar
            Dim blnTlbFound As Boolean = False
            For intA = 0 To mnuGrps.Toolbars.Count - 1
                If mnuGrps.Toolbars.Item(intA).Name = MINTOOLBAR Then
                    blnTlbFound = True
                    tlbTest = mnuGrps.Toolbars.Item(intA)
                    Exit For
                End If
            Next
            If blnTlbFound = False Then
                tlbTest = mnuGrps.Toolbars.Add(MINTOOLBAR)
                ' The toolbar is docked only when it is newly created, so a position the user
                ' chose is kept on later loads.
                tlbTest.Dock(AcToolbarDockStatus.acToolbarDockTop)
            End If
            ' Make it visible
            tlbTest.Visible = True
            ' Loop over each toolbar item
            blnTlbFound = False
            Dim tlbBtnData As AcadToolbarItem
            For Each tlbBtnData In tlbTest
                If tlbBtnData.Name = MININBUTTON Then
                    blnTlbFound = True
                    Exit For
                End If
            Next
            ' The button's icon is set only when the button is created. An existing button keeps
            ' whatever bitmap it already has.
            If blnTlbFound = False Then
                tlbBtnData = tlbTest.AddToolbarButton(1, MININBUTTON, MININBUTTONMSG, strCommand)
                Dim strFilePath As String = System.Reflection.Assembly.GetExecutingAssembly().Location
                strFilePath = Path.GetDirectoryName(strFilePath)
                If strFilePath.Substring(strFilePath.Length - 1, 1) = "\" Then
                    strFilePath = strFilePath.Substring(0, strFilePath.Length - 1)
                End If
                ' The icon is looked up in the parent of the assembly's folder. For example,
                ' C:\Tools\Bin\DWG2PDF.dll gives C:\Tools\Bin, which is trimmed to C:\Tools\.
                strFilePath = strFilePath.Substring(0, strFilePath.LastIndexOf(Path.DirectorySeparatorChar)) & Path.DirectorySeparatorChar
                tlbBtnData.SetBitmaps(strFilePath & PICTURE_NAME, strFilePath & PICTURE_NAME)
            End If
        Catch ex As System.Exception
            ' Err.Description reports the message of the exception that was just caught.
            Application.ShowAlertDialog(Err.Description)
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Nothing is undone here, so the menu and toolbar stay in AutoCAD after unloading.
    ''' </summary>
    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate

    End Sub
End Class
End Namespace
