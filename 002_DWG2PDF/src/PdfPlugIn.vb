' The assembly attributes register Commands as the command class and DWG2PDF_App as the extension
' application. PdfPlugIn's Initialize and Terminate do nothing.
Imports Autodesk.AutoCAD.Runtime

<Assembly: CommandClass(GetType(Global.DWG2PDF.Commands))> 
<Assembly: ExtensionApplication(GetType(Global.DWG2PDF.DWG2PDF.DWG2PDF_App))>
Public Class PdfPlugIn
    Implements IExtensionApplication

#Region "IExtensionApplication Members"

    Public Sub Initialize() Implements IExtensionApplication.Initialize

    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate

    End Sub

#End Region

End Class
