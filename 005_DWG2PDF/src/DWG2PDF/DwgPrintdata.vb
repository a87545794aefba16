' Declares the record pairing one drawing file path with a layout-printing flag.
Namespace DWG2PDF
    Public Class DwgPrintdata
        Public dwgFile As String
        Public PrintLayout As Boolean
    End Class
End Namespace
