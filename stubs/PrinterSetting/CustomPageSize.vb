' Stand-in for the maker's printer-settings library, which imports a set of custom page sizes into
' a printer and removes it again. Here the set is recorded in the registry: Import writes a value
' named by the set's id under HKCU\Software\PrinterSetting\<printer>, Remove deletes that value.
Public Class CustomPageSize
    Public Shared Sub Import(ByVal id As String, ByVal printerName As String)
        Registry.SetValue("HKEY_CURRENT_USER\Software\PrinterSetting\" & printerName, id, "imported")
    End Sub

    Public Shared Sub Remove(ByVal id As String, ByVal printerName As String)
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\PrinterSetting\" & printerName, True)
            If key IsNot Nothing Then key.DeleteValue(id, False)
        End Using
    End Sub
End Class
