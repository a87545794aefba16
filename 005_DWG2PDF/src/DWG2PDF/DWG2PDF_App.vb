' When AutoCAD loads the extension, Initialize adds a DWG-to-PDF entry to a "PYC工具" popup menu and
' to a "PYC工具" toolbar, both in the "acad" menu group. Each piece (menu, menu item, toolbar,
' button) is looked up by its exact name first and created only if missing, so loading again does
' not add duplicates. The menu item and the toolbar button run the same macro string, MyCName. Any
' failure is shown in an alert dialog. Terminate does nothing.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Runtime
Imports System
Imports Exception = System.Exception
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common

Namespace DWG2PDF
Public Class DWG2PDF_App
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication

    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        Try
            Dim acadApp As Autodesk.AutoCAD.Interop.AcadApplication
            acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication

            '获得AUTOCAD的所有菜单组
            Dim MenuGroups As AcadMenuGroups
            MenuGroups = acadApp.MenuGroups

            '获得AUTOCAD所Active的菜单Group
            Dim MenuGroup As AcadMenuGroup
            MenuGroup = MenuGroups.Item("acad") '该菜单主要是所有菜单文件中用ACAD命令浏览到的已加载 

            '=======================DWG批转PDF工具菜单==================================================================
            '获得AUTOCAD所有的菜单组菜单
            Dim PopupMenus As AcadPopupMenus

            Dim NewMenu As AcadPopupMenu
            NewMenu = Nothing


            PopupMenus = MenuGroup.Menus
            Dim EntryExists As Boolean = False
            ' The match is on the full name including the "(&P)" mnemonic, so a menu with the same
            ' text but no mnemonic counts as different.
            For Int As Integer = 0 To PopupMenus.Count - 1
                If PopupMenus.Item(Int).Name = "PYC工具(&P)" Then
                    EntryExists = True
                    NewMenu = PopupMenus.Item(Int)
                    Exit For
                End If
            Next

            '如果菜单不存在,则添加, 如果存在,则使用该菜单
            If EntryExists = False Then
                NewMenu = PopupMenus.Add("PYC工具(&P)")
            End If


            '如果子菜单未加入,则检测后加入
            EntryExists = False
            Dim popupItem As AcadPopupMenuItem
            For Each popupItem In NewMenu
                If popupItem.Label = "DWG批转PDF工具(&T)" Then
                    EntryExists = True
                    Exit For
                End If
            Next
            ' Chr(3) is Ctrl+C, so the two of them cancel any active command before _DWG2PDF runs.
            ' The trailing space acts as Enter to submit the command.
            Dim MyCName As String = Chr(3) & Chr(3) & "_DWG2PDF "
            If EntryExists = False Then
                popupItem = NewMenu.AddMenuItem(1, "DWG批转PDF工具(&T)", MyCName)
            End If
            If NewMenu.OnMenuBar = False Then
                ' Count - 1 inserts the menu before the last menu-bar entry instead of after it.
                NewMenu.InsertInMenuBar(acadApp.MenuBar.Count - 1)
            End If


            '=======================DWG批转PDF工具图标菜单==================================================================
            Dim NewToolBar As AcadToolbar '自定义工具栏 
            EntryExists = False
            For Int As Integer = 0 To MenuGroup.Toolbars.Count() - 1
                If MenuGroup.Toolbars.Item(Int).Name = "PYC工具" Then
                    EntryExists = True
                    NewToolBar = MenuGroup.Toolbars.Item(Int)    '如果自定义工具栏已经加载, 使用该工具栏
                    Exit For
                End If
            Next
            If EntryExists = False Then
                NewToolBar = MenuGroup.Toolbars.Add("PYC工具")

                ' Only a newly created toolbar is docked, so a toolbar that already exists keeps
                ' its current position.
                NewToolBar.Dock(AcToolbarDockStatus.acToolbarDockTop)

            End If
            ' This runs on every load, so a toolbar the user has hidden is shown again.
            NewToolBar.Visible = True
            Dim MyToolbarItem As AcadToolbarItem
            EntryExists = False
            For Each MyToolbarItem In NewToolBar
                If MyToolbarItem.Name = "DWG批转PDF工具" Then
                    EntryExists = True
                    Exit For
                End If
            Next

            If EntryExists = False Then
                MyToolbarItem = NewToolBar.AddToolbarButton(1, "DWG批转PDF工具", "DWG批转PDF工具", MyCName)
                ' The icon is looked for in the parent of the DLL's folder. For example,
                ' D:\A\B\x.dll gives D:\A\B, which is cut back to D:\A\, so the icon path is
                ' D:\A\DWG2PDF.ico.
                Dim PicPath As String = System.Reflection.Assembly.GetExecutingAssembly.Location
                PicPath = System.IO.Path.GetDirectoryName(PicPath)
                ' A trailing backslash is removed first so that LastIndexOf finds the separator
                ' before the last folder name.
                If PicPath.Substring(PicPath.Length - 1, 1) = "\" Then
                    PicPath = PicPath.Substring(0, PicPath.Length - 1)
                End If
                PicPath = PicPath.Substring(0, PicPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar)) + System.IO.Path.DirectorySeparatorChar
                ' The same .ico file is used for both the small and the large bitmap.
                MyToolbarItem.SetBitmaps(PicPath + "DWG2PDF.ico", PicPath + "DWG2PDF.ico")
            End If

        Catch ex As Exception
            ' Err.Description holds the message of the exception caught here.
            Application.ShowAlertDialog(Err.Description)
        Finally
        End Try
    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate

    End Sub

End Class
End Namespace
