' Adds this plugin's entry points to the AutoCAD UI when the extension loads. It finds or creates
' a pull-down menu and a toolbar in the acad menu group, adds a menu item and a toolbar button
' that both run the _DWG2PDF command, and makes the menu and toolbar visible. Each lookup reuses
' an existing element with a matching name or label, so loading the extension again does not add
' duplicates. Terminate does nothing.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Acx = Autodesk.AutoCAD.Interop

Public Class DWG2PDF_App
    Implements Autodesk.AutoCAD.Runtime.IExtensionApplication
    Public Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize
        Try
            Dim appc As Acx.AcadApplication = CType(Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication, _
                                                     Acx.AcadApplication)
            Dim mnus As Acx.AcadMenuGroup = appc.MenuGroups.Item("acad")
            Dim found As Boolean = False
            Dim i As Integer
            ' When a match is found the loop exits early and i keeps its index, which is reused
            ' below; otherwise i ends past the last index and is not used.
            For i = 0 To mnus.Menus.Count - 1
                If mnus.Menus.Item(i).Name = "PYC工具(&P)" Then
                    found = True
                    Exit For
                End If
            Next
            Dim mpuPop As Acx.AcadPopupMenu
            If Not found Then
                mpuPop = mnus.Menus.Add("PYC工具(&P)")
            Else
                mpuPop = mnus.Menus.Item(i)
            End If

            found = False
            Dim mpuPopItem As Acx.AcadPopupMenuItem
            For Each mpuPopItem In mpuPop
                If mpuPopItem.Label = "DWG批转PDF工具(&T)" Then
                    found = True
                    Exit For
                End If
            Next

            Dim strM As String
            ' The two ChrW(3) characters act as the macro's ^C^C and cancel any active command
            ' before _DWG2PDF runs; the trailing space ends the command name.
            strM = ChrW(3) & ChrW(3) & "_DWG2PDF "

            If Not found Then
                mpuPopItem = mpuPop.AddMenuItem(1, "DWG批转PDF工具(&T)", strM)
            End If
            If mpuPop.OnMenuBar = False Then
                ' The menu is placed before the last entry already on the menu bar.
                mpuPop.InsertInMenuBar(appc.MenuBar.Count - 1)
            End If

            found = False
            ' As with the menus, i keeps the matching toolbar's index when the loop exits early.
            For i = 0 To mnus.Toolbars.Count - 1
                If mnus.Toolbars.Item(i).Name = "PYC工具" Then
                    found = True
                    Exit For
                End If
            Next
            Dim tbrToolbar As Acx.AcadToolbar
            If Not found Then
                tbrToolbar = mnus.Toolbars.Add("PYC工具")
                tbrToolbar.Dock(Autodesk.AutoCAD.Interop.Common.AcToolbarDockStatus.acToolbarDockTop)
            Else
                tbrToolbar = mnus.Toolbars.Item(i)
            End If
            tbrToolbar.Visible = True

            found = False
            Dim tbrItem As Acx.AcadToolbarItem
            For Each tbrItem In tbrToolbar
                If tbrItem.Name = "DWG批转PDF工具" Then
                    found = True
                    Exit For
                End If
            Next

            If Not found Then
                ' The icon is set only when the button is first created; an existing button keeps
                ' its current bitmaps.
                tbrItem = tbrToolbar.AddToolbarButton(1, "DWG批转PDF工具", "DWG批转PDF工具", strM)
                Dim strPath As String
                strPath = System.Reflection.Assembly.GetExecutingAssembly.Location()
                strPath = System.IO.Path.GetDirectoryName(strPath)
                If strPath.Substring(strPath.Length - 1, 1) = "\" Then strPath = strPath.Substring(0, strPath.Length - 1)
                ' Moves up one folder from the assembly's directory. For example,
                ' C:\Tools\bin\x.dll gives C:\Tools\bin and then C:\Tools\, which is where
                ' DWG2PDF.ico is expected.
                strPath = strPath.Substring(0, strPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar)) + System.IO.Path.DirectorySeparatorChar
                tbrItem.SetBitmaps(strPath + "DWG2PDF.ico", strPath + "DWG2PDF.ico")

            End If
        Catch ex As Exception
            ' Any failure during menu or toolbar setup is shown in an alert instead of stopping
            ' the load.
            Autodesk.AutoCAD.ApplicationServices.Application.ShowAlertDialog(Err.Description)
        Finally
        End Try
    End Sub

    Public Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
    End Sub
End Class
