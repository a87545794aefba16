' Plain stand-in for the CAD host's API: the automation objects (application, menus, toolbars,
' drawing, layouts, plot settings) and plotting to a PDF printer.
Imports System.Globalization
Imports System.Text
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Interop.Common

Namespace Global.Autodesk.AutoCAD.Interop
    Public Class AcadApplication
        Public ReadOnly Property MenuGroups As New AcadMenuGroups
        Public ReadOnly Property MenuBar As New AcadMenuBar
        Public ReadOnly Property Preferences As New AcadPreferences
        Public Sub New()
            Dim acad As New AcadMenuGroup With {.Name = "acad"}
            For Each n In {"&File", "&Edit", "&View", "&Tools", "&Window", "&Help"}
                Dim m As New AcadPopupMenu With {.Name = n}
                acad.Menus.Items.Add(m)
                MenuBar.Items.Add(m)
            Next
            MenuGroups.Items.Add(acad)
        End Sub
        Public ReadOnly Property ActiveDocument As AcadDocument
            Get
                Return ApplicationServices.Application.DocumentManager.MdiActiveDocument.AcadDocument
            End Get
        End Property
        ''' <summary>The stand-in has no view to zoom.</summary>
        Public Sub ZoomExtents()
        End Sub
    End Class

    Public Class AcadPreferences
        Public ReadOnly Property Files As New AcadPreferencesFiles
    End Class

    Public Class AcadPreferencesFiles
        Public Property AltFontFile As String = "simplex.shx"
        ''' <summary>Folders searched for fonts, separated by ";".</summary>
        Public Property SupportPath As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Fonts")
    End Class

    Public Class AcadMenuGroups
        Inherits AcadCollection(Of AcadMenuGroup)
        Public Shadows Function Item(name As String) As AcadMenuGroup
            Dim g = Items.FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
            If g Is Nothing Then Throw New ArgumentException("No menu group " & name)
            Return g
        End Function
    End Class

    Public Class AcadMenuGroup
        Public Property Name As String
        Public ReadOnly Property Menus As New AcadPopupMenus
        Public ReadOnly Property Toolbars As New AcadToolbars
    End Class

    Public Class AcadPopupMenus
        Inherits AcadCollection(Of AcadPopupMenu)
        Public Function Add(menuName As String) As AcadPopupMenu
            Dim m As New AcadPopupMenu With {.Name = menuName}
            Items.Add(m)
            Return m
        End Function
    End Class

    ''' <summary>The menus shown on the menu bar, left to right.</summary>
    Public Class AcadMenuBar
        Inherits AcadCollection(Of AcadPopupMenu)
    End Class

    Public Class AcadPopupMenu
        Inherits AcadCollection(Of AcadPopupMenuItem)
        Public Property Name As String
        Public ReadOnly Property OnMenuBar As Boolean
            Get
                Return ApplicationServices.Application.AcadApplication.MenuBar.Items.Contains(Me)
            End Get
        End Property
        Public Function AddMenuItem(index As Object, label As String, macro As String) As AcadPopupMenuItem
            Dim i As New AcadPopupMenuItem With {.Label = label, .Macro = macro}
            Items.Insert(Math.Min(CInt(index), Items.Count), i)
            Return i
        End Function
        Public Sub InsertInMenuBar(index As Object)
            Dim bar = ApplicationServices.Application.AcadApplication.MenuBar.Items
            If Not OnMenuBar Then bar.Insert(Math.Max(0, Math.Min(CInt(index), bar.Count)), Me)
        End Sub
    End Class

    Public Class AcadPopupMenuItem
        Public Property Label As String
        Public Property Macro As String
    End Class

    Public Class AcadToolbars
        Inherits AcadCollection(Of AcadToolbar)
        Public Function Add(toolbarName As String) As AcadToolbar
            Dim t As New AcadToolbar With {.Name = toolbarName}
            Items.Add(t)
            Return t
        End Function
    End Class

    Public Class AcadToolbar
        Inherits AcadCollection(Of AcadToolbarItem)
        Public Property Name As String
        Public Property Visible As Boolean
        Public ReadOnly Property DockStatus As AcToolbarDockStatus = AcToolbarDockStatus.acToolbarFloating
        Public Sub Dock(side As AcToolbarDockStatus)
            _DockStatus = side
        End Sub
        Public Function AddToolbarButton(index As Object, buttonName As String, helpString As String, macro As String) As AcadToolbarItem
            Dim b As New AcadToolbarItem With {.Name = buttonName, .HelpString = helpString, .Macro = macro}
            Items.Insert(Math.Min(CInt(index), Items.Count), b)
            Return b
        End Function
    End Class

    Public Class AcadToolbarItem
        Public Property Name As String
        Public Property HelpString As String
        Public Property Macro As String
        Private smallIcon, largeIcon As String
        ''' <summary>Keeps the icon files' names; the stand-in draws no toolbar.</summary>
        Public Sub SetBitmaps(smallIconName As String, largeIconName As String)
            smallIcon = smallIconName
            largeIcon = largeIconName
        End Sub
    End Class

    ''' <summary>The automation view of a drawing.</summary>
    Public Class AcadDocument
        Friend ReadOnly Db As Database
        ''' <summary>The drawing's path ("" for an unsaved drawing), its file name and its folder.</summary>
        Public ReadOnly Property FullName As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property Path As String
        Public ReadOnly Property PlotConfigurations As New AcadPlotConfigurations
        Public ReadOnly Property Layouts As New AcadLayouts
        Public Property ActiveLayout As AcadLayout
        Public ReadOnly Property Plot As AcadPlot

        Friend Sub New(file As String, fileName As String, database As Database)
            Db = database
            FullName = file
            Name = fileName
            Path = If(file = "", "", IO.Path.GetDirectoryName(file))
            For Each l In Db.Layouts.Entries.Values.Cast(Of Layout)().OrderBy(Function(x) x.TabOrder)
                Layouts.Items.Add(New AcadLayout(l))
            Next
            ' Every drawing opens on the first layout in tab order, normally Model. AutoCAD
            ' instead restores the layout that was current when the drawing was last saved.
            ActiveLayout = Layouts.Items(0)
            Plot = New AcadPlot(Me)
        End Sub
        Public ReadOnly Property Application As AcadApplication
            Get
                Return ApplicationServices.Application.AcadApplication
            End Get
        End Property
        Public ReadOnly Property TextStyles As AcadTextStyles
            Get
                Return Db.TextStyles
            End Get
        End Property
        ''' <summary>1 (model space) makes Model the active layout, 0 the first paper layout.</summary>
        Public Property ActiveSpace As AcActiveSpace
            Get
                Return If(ActiveLayout.ModelType, AcActiveSpace.acModelSpace, AcActiveSpace.acPaperSpace)
            End Get
            Set(value As AcActiveSpace)
                ActiveLayout = Layouts.Items(If(value = AcActiveSpace.acModelSpace, 0, 1))
            End Set
        End Property
        ''' <summary>EXTMIN and EXTMAX span the entities of the active layout (0,0,0 when it has none);
        ''' other names are the application's system variables.</summary>
        Public Function GetVariable(name As String) As Object
            ' EXTMIN and EXTMAX are worked out again from the entities on each call, so no Regen
            ' or ZoomExtents is needed first. AutoCAD keeps them as stored values that only a
            ' regeneration updates. Entities whose extents throw are left out without a message.
            If name.ToUpperInvariant() = "EXTMIN" OrElse name.ToUpperInvariant() = "EXTMAX" Then
                Dim boxes As New List(Of Point3d)
                For Each id In ActiveLayout.Layout.Block
                    Dim e = TryCast(id.Target, Entity)
                    Try
                        boxes.Add(e.GeometricExtents.MinPoint)
                        boxes.Add(e.GeometricExtents.MaxPoint)
                    Catch ex As System.Exception
                    End Try
                Next
                If boxes.Count = 0 Then Return New Double() {0, 0, 0}
                Dim ext = Extents3d.Around(boxes)
                Dim p = If(name.ToUpperInvariant() = "EXTMIN", ext.MinPoint, ext.MaxPoint)
                Return New Double() {p.X, p.Y, p.Z}
            End If
            Return ApplicationServices.Application.GetSystemVariable(name)
        End Function
        ''' <summary>The stand-in draws nothing on screen, so there is nothing to regenerate.</summary>
        Public Sub Regen(which As AcRegenType)
        End Sub
    End Class

    ''' <summary>Plots the active layout as its plot settings say.</summary>
    Public Class AcadPlot
        Private ReadOnly doc As AcadDocument
        Friend Sub New(owner As AcadDocument)
            doc = owner
        End Sub

        ''' <summary>Only the PDFCreator printer is served: it writes a one-page PDF named after the drawing
        ''' into Documents/PDFCreator, showing the visible lines and polylines inside the plot window,
        ''' scaled to fit the sheet and centred. Other devices plot nothing and give False.</summary>
        Public Function PlotToDevice(Optional plotConfig As Object = Nothing) As Boolean
            ' The plotConfig argument is ignored here, and the layout's own settings always decide
            ' the plot. AutoCAD would plot with the named PC3 configuration instead of the
            ' layout's device.
            Dim lay = doc.ActiveLayout
            If Not String.Equals(lay.ConfigName, "PDFCreator", StringComparison.OrdinalIgnoreCase) Then Return False
            Dim mm = lay.CanonicalMediaName.Split("("c)(1).Replace("_MM)", "").Split(New String() {"_x_"}, StringSplitOptions.None)
            Dim w = Math.Min(Num(mm(0)), Num(mm(1))) * 72 / 25.4, h = Math.Max(Num(mm(0)), Num(mm(1))) * 72 / 25.4
            If lay.PlotRotation = AcPlotRotation.ac90degrees OrElse lay.PlotRotation = AcPlotRotation.ac270degrees Then
                Dim t = w : w = h : h = t
            End If
            Dim segs As New List(Of Point3d)
            For Each id In lay.Layout.Block
                Dim e = TryCast(id.Target, Curve)
                If e Is Nothing OrElse TypeOf e Is Leader OrElse Not e.Visible Then Continue For
                Dim l = CType(doc.Db.Layers.Records(e.Layer), LayerTableRecord)
                If l.IsFrozen OrElse l.IsOff Then Continue For
                For i = 0 To e.Points.Count - 2
                    segs.Add(e.Points(i))
                    segs.Add(e.Points(i + 1))
                Next
            Next
            Dim lo = lay.WindowMin, hi = lay.WindowMax
            If lay.PlotType <> AcPlotType.acWindow OrElse lo Is Nothing Then
                If segs.Count = 0 Then segs.Add(New Point3d(0, 0, 0))
                Dim ext = Extents3d.Around(segs)
                lo = {ext.MinPoint.X, ext.MinPoint.Y}
                hi = {ext.MaxPoint.X, ext.MaxPoint.Y}
            End If
            Dim ww = Math.Max(hi(0) - lo(0), 0.000001), wh = Math.Max(hi(1) - lo(1), 0.000001)
            Dim s = Math.Min(w / ww, h / wh)
            Dim ox = (w - ww * s) / 2, oy = (h - wh * s) / 2
            Dim content As New StringBuilder("0.5 w")
            Dim inside = Function(p As Point3d) p.X >= lo(0) - 0.000001 AndAlso p.X <= hi(0) + 0.000001 AndAlso p.Y >= lo(1) - 0.000001 AndAlso p.Y <= hi(1) + 0.000001
            For i = 0 To segs.Count - 2 Step 2
                If Not inside(segs(i)) OrElse Not inside(segs(i + 1)) Then Continue For
                content.Append(String.Format(CultureInfo.InvariantCulture, vbLf & "{0:0.###} {1:0.###} m {2:0.###} {3:0.###} l S",
                    ox + (segs(i).X - lo(0)) * s, oy + (segs(i).Y - lo(1)) * s, ox + (segs(i + 1).X - lo(0)) * s, oy + (segs(i + 1).Y - lo(1)) * s))
            Next
            Dim folder = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "PDFCreator")
            IO.Directory.CreateDirectory(folder)
            WritePdf(IO.Path.Combine(folder, IO.Path.GetFileNameWithoutExtension(doc.Name) & ".pdf"), w, h, content.ToString())
            Return True
        End Function

        Private Shared Function Num(s As String) As Double
            Return Double.Parse(s, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>A one-page PDF: catalog, page tree, page with its MediaBox, content stream, xref.</summary>
        Private Shared Sub WritePdf(file As String, w As Double, h As Double, content As String)
            Dim objs = {"<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                String.Format(CultureInfo.InvariantCulture, "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 {0:0.##} {1:0.##}] /Contents 4 0 R >>", w, h),
                "<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream"}
            Dim pdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)
            For i = 0 To objs.Length - 1
                offsets.Add(pdf.Length)
                pdf.Append((i + 1) & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf)
            Next
            Dim xref = pdf.Length
            pdf.Append("xref" & vbLf & "0 5" & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                pdf.Append(o.ToString("D10") & " 00000 n " & vbLf)
            Next
            pdf.Append("trailer" & vbLf & "<< /Size 5 /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
            IO.File.WriteAllText(file, pdf.ToString(), Encoding.ASCII)
        End Sub
    End Class
End Namespace

Namespace Global.Autodesk.AutoCAD.Interop.Common
    ''' <summary>An automation collection: Count, Item(index) and For Each.</summary>
    Public Class AcadCollection(Of T)
        Implements IEnumerable(Of T)
        Friend ReadOnly Items As New List(Of T)
        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property
        Public Function Item(index As Object) As T
            ' Only numeric indexes work in this stub, because CInt rejects a name string with an
            ' exception. AutoCAD's automation collections also accept a member's name, such as
            ' Layouts.Item("Model").
            Return Items(CInt(index))
        End Function
        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Enum AcToolbarDockStatus
        acToolbarDockTop = 0
        acToolbarDockBottom = 1
        acToolbarDockLeft = 2
        acToolbarDockRight = 3
        acToolbarFloating = 4
    End Enum
    Public Enum AcRegenType
        acActiveViewport = 0
        acAllViewports = 1
    End Enum
    Public Enum AcActiveSpace
        acPaperSpace = 0
        acModelSpace = 1
    End Enum
    Public Enum AcPlotPaperUnits
        acInches = 0
        acMillimeters = 1
        acPixels = 2
    End Enum
    Public Enum AcPlotType
        acDisplay = 0
        acExtents = 1
        acLimits = 2
        acView = 3
        acWindow = 4
        acLayout = 5
    End Enum
    Public Enum AcPlotRotation
        ac0degrees = 0
        ac90degrees = 1
        ac180degrees = 2
        ac270degrees = 3
    End Enum
    Public Enum AcPlotScale
        acScaleToFit = 0
        acScale1_1 = 16
    End Enum

    Public Class AcadTextStyle
        Public Property Name As String
        Public Property BigFontFile As String
    End Class

    Public Class AcadTextStyles
        Inherits AcadCollection(Of AcadTextStyle)
    End Class

    Public Class AcadBlock
        ''' <summary>The id of the block's record; New ObjectId(ObjectID) opens it.</summary>
        Public ReadOnly Property ObjectID As Long
        Friend Sub New(id As Long)
            ObjectID = id
        End Sub
    End Class

    ''' <summary>Plot settings: device, style table, sheet, window, rotation, scale.</summary>
    Public Class AcadPlotConfiguration
        Private Shared ReadOnly Sheets As String() = {"ISO_A0_(841.00_x_1189.00_MM)", "ISO_A1_(594.00_x_841.00_MM)",
            "ISO_A2_(420.00_x_594.00_MM)", "ISO_A3_(297.00_x_420.00_MM)", "ISO_A4_(210.00_x_297.00_MM)"}
        Public Property Name As String
        Public Property ModelType As Boolean
        Public Property ConfigName As String = "None"
        Public Property PaperUnits As AcPlotPaperUnits = AcPlotPaperUnits.acMillimeters
        Public Property PlotType As AcPlotType = AcPlotType.acLayout
        Public Property PlotRotation As AcPlotRotation
        Public Property PlotWithPlotStyles As Boolean
        Public Property UseStandardScale As Boolean
        Public Property StandardScale As AcPlotScale
        Public Property CenterPlot As Boolean
        Public Property StyleSheet As String = ""
        Public Property CanonicalMediaName As String = Sheets(4)
        Friend WindowMin, WindowMax As Double()

        Public Sub SetWindowToPlot(lowerLeft As Object, upperRight As Object)
            WindowMin = {CDbl(lowerLeft(0)), CDbl(lowerLeft(1))}
            WindowMax = {CDbl(upperRight(0)), CDbl(upperRight(1))}
        End Sub
        ''' <summary>The stand-in's devices are fixed, so there is nothing to reload.</summary>
        Public Sub RefreshPlotDeviceInfo()
        End Sub
        Public Function GetPlotDeviceNames() As String()
            ' This is a fixed list. AutoCAD returns the plot devices configured on the machine.
            Return {"None", "DWF6 ePlot.pc3", "DWG To PDF.pc3", "PDFCreator"}
        End Function
        Public Function GetPlotStyleTableNames() As String()
            ' This is a fixed list. AutoCAD returns the plot style tables found in its plot style
            ' folders.
            Return {"acad.ctb", "monochrome.ctb", "acad.stb", "monochrome.stb"}
        End Function
        Public Function GetCanonicalMediaNames() As String()
            ' The same five ISO sheets come back whatever ConfigName holds. AutoCAD lists the
            ' media that the selected device offers.
            Return CType(Sheets.Clone(), String())
        End Function
        ''' <summary>ISO_A3_(297.00_x_420.00_MM) is shown as A3.</summary>
        Public Function GetLocaleMediaName(name As String) As String
            If Not Sheets.Contains(name) Then Throw New ArgumentException("eInvalidInput")
            Return name.Substring(4, name.IndexOf("_(") - 4)
        End Function
    End Class

    Public Class AcadPlotConfigurations
        Inherits AcadCollection(Of AcadPlotConfiguration)
        Public Function Add(configName As String, Optional modelType As Object = False) As AcadPlotConfiguration
            Dim c As New AcadPlotConfiguration With {.Name = configName, .ModelType = CBool(modelType)}
            Items.Add(c)
            Return c
        End Function
    End Class

    ''' <summary>A layout with its plot settings; Block holds its entities.</summary>
    Public Class AcadLayout
        Inherits AcadPlotConfiguration
        Friend ReadOnly Layout As Layout
        Public ReadOnly Property Block As AcadBlock
        Friend Sub New(l As Layout)
            Layout = l
            Name = l.LayoutName
            ModelType = l.LayoutName = "Model"
            Block = New AcadBlock(l.Block.Id.Handle)
        End Sub
    End Class

    Public Class AcadLayouts
        Inherits AcadCollection(Of AcadLayout)
    End Class
End Namespace
