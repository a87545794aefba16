' Registers an AutoCAD command that shows a settings dialog and then, for each drawing in the
' shared PrintOptionsData.DwgList, opens it read-only, may swap missing big-font files, finds the
' frames to plot, plots each frame to a PDF printer and moves the new PDF into the chosen output
' folder. The command first runs a role check whose result picks one of two dialog classes, and
' InitForm fills that dialog's device, plot style and sheet-size lists. Frame detection gathers
' the bounding boxes of visible entities into the shared field topLevelExtents, merges overlapping
' boxes and then drops boxes that lie inside others. Each remaining box gets an A-series sheet
' name, is plotted by ComPlotLayout and is picked up from the printer's output folder by
' MovePlotPdfFile. Settings and the output counter pass through PrintOptionsData, so the dialog
' must have run before ExecuteConvert.
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports System.IO
Imports Autodesk.AutoCAD.Geometry

Namespace DWG2PDF
    Public Class DWG2PDF_Commands

        ''' <summary>
        ''' Plot configuration that InitForm adds to the active document; it is used only to list
        ''' the available plot devices and plot style tables.
        ''' </summary>
        Dim oplot As Autodesk.AutoCAD.Interop.Common.AcadPlotConfiguration
        Dim MediaIndex As Integer
        ''' <summary>
        ''' Working list of frame boxes shared across methods: AddBoxInList merges into it,
        ''' SeparateOneSpace filters it, and PrintOneLayout plots each entry. Because it is a field,
        ''' it must be cleared before each layout is scanned, which PrintOneLayout does.
        ''' </summary>
        Dim topLevelExtents As List(Of GeoAPI.Geometries.IEnvelope) = New List(Of GeoAPI.Geometries.IEnvelope)()
        Dim foxitPdfFolder As String
        Private Const APP_VER As String = "3.3.4.20121113_Release"
        Private Const APP_HELP As String = "\DWG批转PDF工具用户手册V3.3.2.pdf"
        ''' <summary>
        ''' Expected hash of the loaded assembly whose name begins with APPROLE; GetRightFlag
        ''' compares it with the lower-cased hash of that assembly's file.
        ''' </summary>
        Private App_MD5 As String = "a597dda5116ebfe85266e5525bd90ec6"
        ''' <summary>
        ''' Maps each upper-cased locale media name to its canonical media name for the current
        ''' device. ComPlotLayout refills it on every plot, and the sheet names it is keyed by (such
        ''' as "A3") must match these locale names exactly.
        ''' </summary>
        Dim LocalMediaNames As Dictionary(Of String, String) = New Dictionary(Of String, String)
        ''' <summary>
        ''' Holds -1 until GetRightFlag runs; afterwards 0 selects BRAVETIX_FrmAds, 1 selects
        ''' BRAVETIX_FrmNoAds, and any other value ends the command.
        ''' </summary>
        Dim RightNumber As Integer = -1
        ''' <summary>
        ''' num becomes 1 after the first GetRightFlag call and stays at 1, while bs keeps the value
        ''' num had before that call: 0 on the first run and 1 on later runs.
        ''' </summary>
        Dim num As Integer = 0
        Dim bs As Integer = 0
        ''' <summary>
        ''' Folder of this assembly; GetRightFlag builds the dialog image path from it.
        ''' </summary>
        Dim strPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        Private APP_NAME As String = "DWG批转PDF工具"

        ''' <summary>
        ''' CommandFlags.Session runs the command in the application context instead of one
        ''' document's context, which lets the conversion loop open, switch to and close other
        ''' drawings.
        ''' </summary>
        <Autodesk.AutoCAD.Runtime.CommandMethod("DWG2PDF", Autodesk.AutoCAD.Runtime.CommandFlags.Session)> _
        Public Sub DWG2PDFCommand() ' This method can have any name

            ' Any value other than 0 or 1 (including the -1 returned on errors) stops the command
            ' without showing a dialog.
            RightNumber = GetRightFlag()

            If (RightNumber < 0 Or RightNumber > 1) Then
                Exit Sub
            End If

            ' Stored in PrintOptionsData so the dialogs and other code can read the same level.
            PrintOptionsData.RightNum = RightNumber
            If RightNumber = 0 Then

                Dim frm As New BRAVETIX_FrmAds
                ' bs is 0 only on the first run of the command for this instance, so the dialog
                ' can tell a first run from a repeat.
                frm.num = bs
                frm._RightFlag = RightNumber
                ' InitForm returns False after showing its own message, for example when the plot
                ' configuration cannot be added, so the dialog is never shown in that case.
                If InitForm(frm) = False Then Exit Sub

                Application.ShowModalDialog(frm)
                ' CanGo is set by the dialog when the user confirms; it is reset right away so a
                ' later check of the same form does not read it as confirmed again.
                If frm.CanGo = True Then
                    frm.CanGo = False
                    ExecuteConvert(frm.IsReplaceShx)

                End If
            ElseIf RightNumber = 1 Then

                Dim frm As New BRAVETIX_FrmNoAds
                frm._RightFlag = RightNumber
                If InitForm(frm) = False Then Exit Sub

                Application.ShowModalDialog(frm)
                If frm.CanGo = True Then
                    frm.CanGo = False
                    ExecuteConvert(frm.IsReplaceShx)
                End If

            End If

        End Sub
        '版权信息
        Private Function GetRightFlag() As Integer
            ' bs takes num before num is raised, so the update check below runs only on the first
            ' call for this instance.
            bs = num
            If (num = 0) Then
                CheckForUpdate()
                num = num + 1
            End If
            Dim RightNum As Integer = -1
            Try
                Dim ApproleLocation As String = ""
                ' Takes the first loaded assembly whose full name begins with "APPROLE" in any
                ' letter case; the length test keeps Substring from throwing on names shorter than
                ' seven characters.
                Dim assems() As System.Reflection.Assembly = System.AppDomain.CurrentDomain.GetAssemblies
                For Each asm As Reflection.Assembly In assems
                    If asm.FullName.Length >= 7 AndAlso asm.FullName.Substring(0, 7).ToUpper = "APPROLE" Then
                        ApproleLocation = asm.Location
                        Exit For
                    End If
                Next
                ' When no such assembly is loaded, or its file hash differs from App_MD5, the
                ' result stays -1.
                If ApproleLocation.Length > 0 Then
                    If AppRole.RoleConfig.GetMd5Hash(ApproleLocation).ToLower = App_MD5 Then
                        ' The shared RoleConfig properties are set before an instance is created
                        ' and checked, so the check sees this program's id, version, name and
                        ' image.
                        AppRole.RoleConfig.Pid = "1"
                        AppRole.RoleConfig.Version = APP_VER
                        AppRole.RoleConfig.AppName = APP_NAME
                        AppRole.RoleConfig.ImgPath = strPath + "\dwg2pdf.gif"
                        AppRole.RoleConfig.Pname = "DWG2PDF"
                        Dim role As AppRole.RoleConfig = New AppRole.RoleConfig()

                        ' CheckRole True gives level 1. Otherwise Start is called, and only a
                        ' return value of "1" gives level 0; any other string leaves -1.
                        If role.CheckRole = True Then
                            RightNum = 1
                        Else
                            Dim s As String = role.Start()
                            If s = "1" Then
                                RightNum = 0
                            End If
                        End If
                    Else
                        RightNum = -1
                    End If
                Else
                    RightNum = -1
                End If
            Catch ex As Exception
                ' Any exception during the check counts as no permission, and DWG2PDFCommand then
                ' ends.
                RightNum = -1
            End Try
            Return RightNum
        End Function

        Private Function InitForm(ByRef frm As BRAVETIX_FrmAds) As Boolean
            Dim b As Boolean = True
            Try

                ' Adds a plot configuration named "DWG2PDF" of the active layout's model type. It
                ' is only needed to query device and style table names; any failure here is
                ' reported by the Catch below.
                oplot = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.PlotConfigurations.Add("DWG2PDF", Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.ActiveLayout.ModelType)


                ' GetPlotDeviceNames returns a COM array as Object; For Each turns each element
                ' into a String. Only devices whose name contains "pdffactory", "adobe" or
                ' "pdfcreator" (any case) are offered.
                Dim items As Object = oplot.GetPlotDeviceNames()
                frm.cmbPlotConfigNames.Items.Clear()
                For Each item As String In items
                    If item.ToLower.Contains("pdffactory") Or item.ToLower.Contains("adobe") Or item.ToLower.Contains("pdfcreator") Then
                        frm.cmbPlotConfigNames.Items.Add(item)
                    End If
                Next

                Dim plotStyleNames As String() = oplot.GetPlotStyleTableNames()
                frm.cmbPlotStyleSheet.Items.Clear()
                For i As Integer = 0 To plotStyleNames.Length - 1
                    ' Cuts the four-character extension, e.g. "monochrome.ctb" becomes
                    ' "monochrome", so a .ctb and a .stb with the same base name appear once.
                    ' ComPlotLayout adds ".stb" or ".ctb" again according to PSTYLEMODE.
                    Dim plotStyleName As String = plotStyleNames(i).Substring(0, plotStyleNames(i).Length - 4)
                    If Not frm.cmbPlotStyleSheet.Items.Contains(plotStyleName) Then
                        frm.cmbPlotStyleSheet.Items.Add(plotStyleName)
                    End If
                Next

                ' Picks the first sheet-size option; the combo box must already hold at least one
                ' item, or setting the index throws.
                frm.cmbAppointTuFu.SelectedIndex = 0

                If frm.cmbPlotStyleSheet.Items.Count > 0 Then frm.cmbPlotStyleSheet.SelectedIndex = 0
                ' The first device whose name contains "pdfcreator" is preselected; if there is
                ' none, no device is selected and the user must pick one.
                If frm.cmbPlotConfigNames.Items.Count > 0 Then
                    For i As Integer = 0 To frm.cmbPlotConfigNames.Items.Count - 1
                        If frm.cmbPlotConfigNames.Items(i).ToString.ToLower.Contains("pdfcreator") Then
                            frm.cmbPlotConfigNames.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                MsgBox("初始化失败：" & ex.Message, MsgBoxStyle.Information, "警告")
                b = False
            End Try
            Return b
        End Function

        ''' <summary>
        ''' Same steps as the BRAVETIX_FrmAds overload, written for the other dialog class; a change
        ''' to one overload has to be made in both.
        ''' </summary>
        Private Function InitForm(ByRef frm As BRAVETIX_FrmNoAds) As Boolean
            Dim b As Boolean = True

            Try
                oplot = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.PlotConfigurations.Add("DWG2PDF", Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.ActiveLayout.ModelType)

                Dim items As Object = oplot.GetPlotDeviceNames()
                frm.cmbPlotConfigNames.Items.Clear()
                For Each item As String In items
                    If item.ToLower.Contains("pdffactory") Or item.ToLower.Contains("adobe") Or item.ToLower.Contains("pdfcreator") Then
                        frm.cmbPlotConfigNames.Items.Add(item)
                    End If
                Next

                Dim plotStyleNames As String() = oplot.GetPlotStyleTableNames()
                frm.cmbPlotStyleSheet.Items.Clear()
                For i As Integer = 0 To plotStyleNames.Length - 1
                    Dim plotStyleName As String = plotStyleNames(i).Substring(0, plotStyleNames(i).Length - 4)
                    If Not frm.cmbPlotStyleSheet.Items.Contains(plotStyleName) Then
                        frm.cmbPlotStyleSheet.Items.Add(plotStyleName)
                    End If
                Next

                frm.cmbAppointTuFu.SelectedIndex = 0

                If frm.cmbPlotStyleSheet.Items.Count > 0 Then frm.cmbPlotStyleSheet.SelectedIndex = 0
                If frm.cmbPlotConfigNames.Items.Count > 0 Then
                    For i As Integer = 0 To frm.cmbPlotConfigNames.Items.Count - 1
                        If frm.cmbPlotConfigNames.Items(i).ToString.ToLower.Contains("pdfcreator") Then
                            frm.cmbPlotConfigNames.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                MsgBox("初始化失败：" & ex.Message, MsgBoxStyle.Information, "警告")
                b = False
            End Try
            Return b
        End Function

        ''' <summary>
        ''' 获取生成的PDF的文件名
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetPDFFileName() As String
            ' Polls the printer output folder up to 8,000,000 times, with no pause, until a PDF
            ' appears. It returns the first file GetFiles lists, or an empty string if none shows
            ' up. ExecuteConvert empties the folder beforehand and MovePlotPdfFile removes each
            ' file, so the file found is the one just plotted.
            Dim c As Long = 8000000
            Dim files As String() = Directory.GetFiles(PrintOptionsData.PrintOutPdf, "*.pdf")
            Do While c > 0 And files.Length <= 0
                c -= 1
                files = Directory.GetFiles(PrintOptionsData.PrintOutPdf, "*.pdf")
            Loop
            If files.Length > 0 Then Return files(0)
            Return ""
        End Function



        Private Sub ReplaceNotExistsStyleFile(ByVal ThisDrawing As Interop.AcadDocument)
            Try
                ' AltFontFile is an application preference, not a setting of this drawing, so the
                ' txt.shx substitute stays in effect for every drawing opened later.
                ThisDrawing.Application.Preferences.Files.AltFontFile = "txt.shx"
                For Each textStyle As Interop.Common.AcadTextStyle In ThisDrawing.TextStyles
                    ' A text style gets gbcbig.shx when SHXIsExists finds its big font file in
                    ' none of the support folders or the drawing's own folder.
                    If SHXIsExists(textStyle.BigFontFile, ThisDrawing) = False Then
                        textStyle.BigFontFile = "gbcbig.shx"
                    End If
                Next
                ' Regenerating all viewports makes the changed fonts show up before the layouts
                ' are plotted.
                ThisDrawing.Regen(Interop.Common.AcRegenType.acAllViewports)
            Catch ex As Exception
                ' An error shows a message and stops the remaining replacements, but the caller
                ' still goes on to plot the drawing.
                MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
            End Try
        End Sub

        ''' <summary>
        ''' 查找是否已经存在shx文件
        ''' </summary>
        ''' <param name="filename">被查找的文件名</param>
        ''' <param name="ThisDrawing"></param>
        Private Function SHXIsExists(ByVal filename As String, ByVal ThisDrawing As Interop.AcadDocument) As Boolean
            Try
                ' Splits SupportPath on ";". ReDim Preserve with the old length as the new upper
                ' bound adds one slot, which receives the drawing's folder; e.g. "C:\a;C:\b" gives
                ' three folders to search.
                Dim dirs() As String = ThisDrawing.Application.Preferences.Files.SupportPath.Split(New Char() {";"c})
                ReDim Preserve dirs(dirs.Length)
                dirs(dirs.Length - 1) = ThisDrawing.Path
                For Each dir As String In dirs
                    If File.Exists(dir & "\" & filename) Then
                        Return True
                    End If
                Next
                Return False
            Catch ex As Exception
                ' Any error while searching counts as not found, so the caller replaces the font.
                Return False
            End Try
        End Function

        Private Function SeparateDrawing(doc As Document, Optional isLayout As Boolean = False) As Boolean
            Try
                ' Reads paper space when isLayout is True, otherwise model space, and returns True
                ' unless an exception is thrown while scanning.
                Dim db As Database = doc.Database
                Dim trans As Transaction = db.TransactionManager.StartTransaction
                Dim btb As BlockTable = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                If (isLayout) Then
                    Dim spaceId As ObjectId = btb(BlockTableRecord.PaperSpace)
                    SeparateOneSpace(spaceId, trans)
                Else
                    Dim spaceId As ObjectId = btb(BlockTableRecord.ModelSpace)
                    SeparateOneSpace(spaceId, trans)
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try


        End Function

        Private Sub SeparateOneSpace(spaceId As ObjectId, trans As Transaction)
            ' Scans one space block record. Entities that are erased, invisible, or on a frozen or
            ' switched-off layer are skipped; every other entity goes to AddBoxInList, which
            ' merges its box into topLevelExtents.
            Dim btr As BlockTableRecord = trans.GetObject(spaceId, OpenMode.ForRead)
            Dim entList = New List(Of Entity)()
            For Each id As ObjectId In btr
                Dim ent As Entity = trans.GetObject(id, OpenMode.ForRead)
                entList.Add(ent)
                If ent.IsErased Or Not ent.Visible Then
                    ' 删除的实体，不显示的实体
                Else
                    Dim lyr As LayerTableRecord = trans.GetObject(ent.LayerId, OpenMode.ForRead)
                    If lyr.IsFrozen Or lyr.IsOff Then
                        ' 如果实体所在的图层是被冻结的、关闭的，则不要考虑这个实体
                    Else
                        AddBoxInList(ent)
                    End If

                End If

            Next
            btr.Dispose()

            Dim topLevelExtentsFiltered As List(Of GeoAPI.Geometries.IEnvelope) = New List(Of GeoAPI.Geometries.IEnvelope)()

            For Each env As GeoAPI.Geometries.IEnvelope In topLevelExtents
                ' Keeps only boxes that have both a width and a height; e.g. the box of one
                ' horizontal line, with MinY equal to MaxY, is dropped here.
                If Not env.MinX = env.MaxX And Not env.MinY = env.MaxY Then
                    topLevelExtentsFiltered.Add(env)
                End If
            Next
            ' The shared list is cleared and then refilled with only the outermost boxes.
            topLevelExtents.Clear()


            ' Compares every pair, so the work grows with the square of the number of boxes.
            ' AddBoxInList never merges block references, so a block's box can sit inside a frame
            ' box; this pass removes such nested boxes.
            For i As Int32 = 0 To topLevelExtentsFiltered.Count - 1
                Dim contains = False
                For j As Int32 = 0 To topLevelExtentsFiltered.Count - 1

                    ' An envelope that lies inside any other envelope is dropped, so only the
                    ' outermost frames are left to plot. Of two equal envelopes the first stays.
                    If Not i = j AndAlso topLevelExtentsFiltered(j).Contains(topLevelExtentsFiltered(i)) AndAlso (j < i OrElse Not topLevelExtentsFiltered(i).Contains(topLevelExtentsFiltered(j))) Then
                        contains = True
                        Exit For
                    End If
                Next
                If Not contains Then
                    topLevelExtents.Add(topLevelExtentsFiltered(i))
                End If

            Next
        End Sub

        Private Function GetEntBound(ent As Entity) As Extents3d
            Dim outputBoundingBox As Extents3d

            Try
                ' GeometricExtents can throw for entities with no extents; the exception is
                ' swallowed and the default Extents3d value is returned instead.
                outputBoundingBox = ent.GeometricExtents
            Catch e As System.Exception

            End Try
            Return outputBoundingBox
        End Function

        ''' <summary>
        ''' 将一个实体的边界框置于一个列表中
        ''' </summary>
        ''' <param name="ent"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function AddBoxInList(ent As Entity) As Boolean
            If Not ent Is Nothing Then
                ' LineZhi True makes GetExent3d reject slanted lines, so only block references,
                ' curves, and horizontal or vertical lines add boxes.
                Dim dwgExt As Extents3d = GetExent3d(ent, True)
                If dwgExt.Equals(Nothing) Then Return False
                Dim minPoint As Point3d = dwgExt.MinPoint
                ' A box whose min and max points coincide (a single point) adds nothing and
                ' returns False.
                If minPoint.Equals(dwgExt.MaxPoint) Then
                    Return False
                End If
                Dim entityEnv As GeoAPI.Geometries.IEnvelope = ToEnvelope(dwgExt)
                Dim extsOfEnt As GeoAPI.Geometries.IEnvelope = entityEnv
                Dim envList = New List(Of GeoAPI.Geometries.IEnvelope)()
                ' Each existing box is tested against the entity's own box, not against the
                ' growing union, so the merged result can overlap boxes that stay in the list.
                For Each env1 As GeoAPI.Geometries.IEnvelope In topLevelExtents
                    Dim intersection As GeoAPI.Geometries.IEnvelope = env1.Intersection(extsOfEnt)

                    If Not intersection.IsNull Then
                        ' Merges when the overlap is almost a single point (both sides at most
                        ' 1e-5) or has an area above 1e-5. Two boxes that share only an edge, e.g.
                        ' an overlap 0 wide and 10 high, have zero area and stay separate.
                        If (intersection.MaxX - intersection.MinX <= 0.00001 And intersection.MaxY - intersection.MinY <= 0.00001) Or intersection.Area > 0.00001 Then
                            If Not TypeOf ent Is BlockReference Then
                                ' Oops: these cases are where the Inserts have a large bounding box -- 
                                ' these are now excluded
                                envList.Add(env1)
                            End If

                        End If
                    End If
                Next
                ' Example: existing box (0,0)-(10,10) and entity box (5,5)-(20,20) overlap with
                ' area 25, so the existing box is removed and (0,0)-(20,20) is added in its place.
                For Each env2 As GeoAPI.Geometries.IEnvelope In envList
                    entityEnv = entityEnv.Union(env2)
                    topLevelExtents.Remove(env2)
                Next
                ' The entity's box, merged or not, is always added, so every accepted entity
                ' leaves a box in the list.
                topLevelExtents.Add(entityEnv)
            End If

            Return True

        End Function

        Private Function NewAddBoxInList(ent As Entity) As Boolean
            If Not ent Is Nothing Then
                ' Getting the extents of an "empty" object (such as a BlockRefence that has a
                ' title block with lots of attributes)
                ' can produce a bounding box that is very much larger than the equivalent cross 
                ' made by setting the x,y point data values of the entity to the bound coordinates
                Dim dwgExt As Extents3d = GetEntBound(ent)
                Dim minPoint As Point3d = dwgExt.MinPoint
                If dwgExt.Equals(Nothing) Or ent.Visible = False Or minPoint.Equals(dwgExt.MaxPoint) Then
                    Return False
                End If
                Dim entityEnv As GeoAPI.Geometries.IEnvelope = ToEnvelope(dwgExt)
                Dim extsOfEnt As GeoAPI.Geometries.IEnvelope = entityEnv
                Dim envList = New List(Of GeoAPI.Geometries.IEnvelope)()
                For Each env1 As GeoAPI.Geometries.IEnvelope In topLevelExtents
                    Dim intersection As GeoAPI.Geometries.IEnvelope = env1.Intersection(extsOfEnt)

                    If Not intersection.IsNull Then

                        If (intersection.MaxX - intersection.MinX <= 0.00001 And intersection.MaxY - intersection.MinY <= 0.00001) Or intersection.Area > 0.0000001 Then
                            If Not TypeOf ent Is BlockReference Then
                                ' Oops: these cases are where the Inserts have a large bounding box -- 
                                ' these are now excluded
                                envList.Add(env1)
                            End If

                        End If
                    End If
                Next
                For Each env2 As GeoAPI.Geometries.IEnvelope In envList
                    entityEnv = entityEnv.Union(env2)
                    topLevelExtents.Remove(env2)
                Next
                topLevelExtents.Add(entityEnv)
            End If

            Return True

        End Function

        ''' <summary>
        ''' 获取一个实体的范围
        ''' </summary>
        ''' <param name="ent"></param>
        ''' <param name="LineZhi"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetExent3d(ent As Entity, LineZhi As Boolean) As Extents3d


            ' Only block references and curves qualify. With LineZhi True, a Line whose X and Y
            ' both change is rejected: (0,0)-(10,5) is rejected, while (0,0)-(10,0) is kept.
            ' Leaders are rejected even though they are curves, because that test comes last. A
            ' rejected entity returns Nothing.
            Dim zhengchang As Boolean = False

            If TypeOf ent Is BlockReference Then
                zhengchang = True
            End If
            If TypeOf ent Is Curve Then
                zhengchang = True
            End If

            If TypeOf ent Is Autodesk.AutoCAD.DatabaseServices.Line And LineZhi = True Then
                Dim pLine As Autodesk.AutoCAD.DatabaseServices.Line = ent
                If pLine.StartPoint.Coordinate(0) <> pLine.EndPoint.Coordinate(0) And pLine.StartPoint.Coordinate(1) <> pLine.EndPoint.Coordinate(1) Then
                    zhengchang = False
                End If
            End If

            If TypeOf ent Is Autodesk.AutoCAD.DatabaseServices.Leader Then
                zhengchang = False
            End If

            If zhengchang Then
                Try
                    ' Block references read GeometricExtents here, so their exception is caught
                    ' below. Other curves go through GetEntBound, which handles its own exception.
                    If TypeOf ent Is BlockReference Then
                        Dim blkRef As BlockReference = ent
                        Return blkRef.GeometricExtents
                    Else
                        Return GetEntBound(ent)
                    End If

                Catch e As System.Exception
                    Return Nothing
                End Try
            Else
                Return Nothing
            End If

        End Function

        Private Function NewGetExent3d(ent As Entity, LineZhi As Boolean) As Extents3d

            ' Same filter as GetExent3d, but viewports also qualify and every accepted entity's
            ' extents come from GetEntBound.
            Dim zhengchang As Boolean = False

            If TypeOf ent Is Viewport Then
                zhengchang = True
            End If
            If TypeOf ent Is BlockReference Then
                zhengchang = True
            End If
            If TypeOf ent Is Curve Then
                zhengchang = True
            End If

            If TypeOf ent Is Autodesk.AutoCAD.DatabaseServices.Line And LineZhi = True Then
                Dim pLine As Autodesk.AutoCAD.DatabaseServices.Line = ent
                If pLine.StartPoint.Coordinate(0) <> pLine.EndPoint.Coordinate(0) And pLine.StartPoint.Coordinate(1) <> pLine.EndPoint.Coordinate(1) Then
                    zhengchang = False
                End If
            End If

            If TypeOf ent Is Autodesk.AutoCAD.DatabaseServices.Leader Then
                zhengchang = False
            End If

            If zhengchang Then
                Try
                    Return GetEntBound(ent)
                Catch e As System.Exception
                    Return Nothing
                End Try
            Else
                Return Nothing
            End If

        End Function

        ''' <summary>
        ''' 判断一个图形的图幅
        ''' </summary>
        ''' <param name="rect"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetTuFu(rect As GeoAPI.Geometries.IEnvelope) As String
            Dim s As String = ""
            Dim l As Integer
            Dim w As Integer
            Try
                ' Puts the short side in w and the long side in l, rounding halves away from zero
                ' to whole units. E.g. a box 420.2 wide and 297.4 high gives w=297 and l=420,
                ' which IsStandTuFu matches as A3.
                If rect.Height > rect.Width Then
                    w = Math.Round(rect.Width, MidpointRounding.AwayFromZero)
                    l = Math.Round(rect.Height, MidpointRounding.AwayFromZero)
                Else
                    w = Math.Round(rect.Height, MidpointRounding.AwayFromZero)
                    l = Math.Round(rect.Width, MidpointRounding.AwayFromZero)
                End If
                ' IsStandTuFu tests A4, A3, A2, A1 and A0 in that order and returns the first
                ' match. With integer sides, the distance test below 0.1 means an exact match. The
                ' text test also matches when the digits appear inside the numbers, so a frame
                ' drawn 2970 by 4200 (ten times A3) is also named A3.
                Dim tuFuIndex As Integer = IsStandTuFu(w, l)
                If tuFuIndex >= 0 Then
                    s = "A" & tuFuIndex.ToString
                Else
                    ' VB's "/" divides as Double, so the long-to-short ratio keeps its fraction,
                    ' e.g. 600/400 gives 1.5.
                    s = GetApproachTuFu(l / w)
                End If
            Catch ex As Exception

            End Try
            Return s
        End Function

        ''' <summary>
        ''' 判断一个图形的宽度和长度是否是标准A0-A4，是，则返回序号（A4：4 A3：3 A2：2 A1：1 A0：0），不是，则返回-1
        ''' </summary>
        ''' <param name="sl"></param>
        ''' <param name="ll"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function IsStandTuFu(sl As Integer, ll As Integer) As Integer

            'A4
            If (Math.Abs(sl - 210) < 0.1 And Math.Abs(ll - 297) < 0.1) Or (sl.ToString.Contains("210") And ll.ToString.Contains("297")) Then
                Return 4
            End If

            'A3
            If (Math.Abs(sl - 297) < 0.1 And Math.Abs(ll - 420) < 0.1) Or (sl.ToString.Contains("297") And ll.ToString.Contains("420")) Then
                Return 3
            End If

            'A2
            If (Math.Abs(sl - 420) < 0.1 And Math.Abs(ll - 594) < 0.1) Or (sl.ToString.Contains("420") And ll.ToString.Contains("594")) Then
                Return 2
            End If

            'A1
            If (Math.Abs(sl - 594) < 0.1 And Math.Abs(ll - 841) < 0.1) Or (sl.ToString.Contains("594") And ll.ToString.Contains("841")) Then
                Return 1
            End If

            'A0
            If (Math.Abs(sl - 841) < 0.1 And Math.Abs(ll - 1189) < 0.1) Or (sl.ToString.Contains("841") And ll.ToString.Contains("1189")) Then
                Return 0
            End If

            ' Sizes that match none of the five standard pairs return -1, and GetTuFu then goes by
            ' aspect ratio instead.
            Return -1
        End Function

        ''' <summary>
        ''' 依照嵌入式中配置文件DWG2PDF.ini中的自适应图幅识别图形的图幅，选择最接近长宽比的图幅标准
        ''' </summary>
        ''' <param name="v"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetApproachTuFu(v As Double) As String

            Dim s As String = ""
            Dim exePath As String = System.Reflection.Assembly.GetExecutingAssembly.Location
            exePath = IO.Path.GetDirectoryName(exePath)

            ' Drops a trailing backslash, then takes the parent of the assembly's folder; e.g. an
            ' assembly in C:\X\bin leads to C:\X\DWG2PDF.ini. Without that file the result is an
            ' empty string.
            If exePath.Substring(exePath.Length - 1, 1) = "\" Then
                exePath = exePath.Substring(0, exePath.Length - 1)
            End If
            exePath = exePath.Substring(0, exePath.LastIndexOf(IO.Path.DirectorySeparatorChar)) + IO.Path.DirectorySeparatorChar + "DWG2PDF.ini"

            If Not File.Exists(exePath) Then Return ""

            Dim approachTuFu As String = "A4"
            Using sr As New StreamReader(exePath)
                ' A line wins only when its ratio differs from v by less than this starting value
                ' or the best difference found so far. When no line wins, "A4" is returned.
                Dim minDiff As Double = 1.4142857142857144
                While Not sr.EndOfStream
                    s = sr.ReadLine.Trim
                    If s.Length < 2 Then Continue While
                    ' Lines shorter than two characters, lines starting with "//" and lines with
                    ' fewer than three comma-separated fields are skipped.
                    If s.Substring(0, 2) = "//" Then Continue While  '测试用图幅//A4,420,594 即 841,594

                    Dim strs As String() = s.Split(New Char() {","c})

                    If strs.Length < 3 Then Continue While

                    ' The ratio is the third field over the second, and the first field is the
                    ' sheet name. E.g. with v=1.5, the line "A3,297,420" gives 1.414, a difference
                    ' of about 0.086. A non-numeric field makes Integer.Parse throw, and GetTuFu's
                    ' Catch then returns an empty string.
                    If Math.Abs(v - (Integer.Parse(strs(2)) / Integer.Parse(strs(1)))) < minDiff Then
                        approachTuFu = strs(0)
                        minDiff = Math.Abs(v - (Integer.Parse(strs(2)) / Integer.Parse(strs(1))))
                    End If


                End While
            End Using
            Return approachTuFu
        End Function


        ''' <summary>
        ''' 判断两个环境变量之间是否存在交集
        ''' </summary>
        ''' <param name="env1"></param>
        ''' <param name="env2"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function IsDisjoint(env1 As GisSharpBlog.NetTopologySuite.Geometries.Envelope, env2 As GisSharpBlog.NetTopologySuite.Geometries.Envelope) As Boolean
            ' Envelopes that touch, or lie closer than AutoCAD's global point tolerance, count as
            ' not disjoint.
            Return env1.Distance(env2) > Tolerance.Global.EqualPoint
        End Function

        ''' <summary>
        ''' 判断两个环境变量之间是否有交集
        ''' </summary>
        ''' <param name="ext1"></param>
        ''' <param name="ext2"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function IsDisjoint(ext1 As Extents3d, ext2 As Extents3d) As Boolean
            ' Only X and Y are compared; ToCoordinate drops Z.
            Return IsDisjoint(ToEnvelope(ext1), ToEnvelope(ext2))
        End Function

        ''' <summary>
        '''  Convert the point into an equivalent coordinate.  
        ''' </summary>
        ''' <param name="pt"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ToCoordinate(pt As Point3d) As GisSharpBlog.NetTopologySuite.Geometries.Coordinate
            Return New GisSharpBlog.NetTopologySuite.Geometries.Coordinate(pt.X, pt.Y)
        End Function

        ''' <summary>
        ''' Convert the extents info an equivalent envelope
        ''' </summary>
        ''' <param name="ext1"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function ToEnvelope(ext1 As Extents3d) As GisSharpBlog.NetTopologySuite.Geometries.Envelope
            ' The envelope is built from the two corner coordinates, and the library orders the
            ' minimum and maximum values itself.
            Return New GisSharpBlog.NetTopologySuite.Geometries.Envelope(ToCoordinate(ext1.MinPoint), ToCoordinate(ext1.MaxPoint))
        End Function


        Private Function AnyLikeMapBorder(env1 As GeoAPI.Geometries.IEnvelope, env2 As GeoAPI.Geometries.IEnvelope) As Boolean
            ' True when either box covers more than 10 square drawing units.
            Return env1.Area > 10 Or env2.Area > 10
        End Function

        Private Function OuterTouches(env1 As GeoAPI.Geometries.IEnvelope, env2 As GeoAPI.Geometries.IEnvelope) As Boolean
            ' outer touches are those where the envelopes cross over or just meet
            If env1.Contains(env2.Centre) Or env2.Contains(env1.Centre) Then Return False
            ' Reached only when neither box contains the other's centre, that is, when the boxes
            ' cross or just meet.
            Return True
        End Function

        Private Function AlmostEqual(d1 As Double, d2 As Double) As Boolean
            ' Two values count as equal when they differ by less than AutoCAD's global point
            ' tolerance.
            Return Math.Abs(d1 - d2) < Tolerance.Global.EqualPoint
        End Function

        ''' <summary>
        ''' 比较版本
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CheckForUpdate()
            ' Passes this assembly's folder, the version file name, the updater path relative to
            ' that folder, and the dialog title and message to CheckVersionFunc.
            Dim appPath As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
            Dim version As String = "BRAVETIXVersion.xml"
            Dim startAppPath As String = "\BRAVETIXAutoUpdate.exe"
            Dim showTitle As String = "更新"
            Dim content As String = "当前程序已经有新版本，更新前请将当前窗口中的文件进行保存。点击确定进行更新？"
            CheckVersionFunc.CheckVersionForUpdate(appPath, version, startAppPath, showTitle, content)
        End Sub

        Public Sub tt33()
            Dim ed As Editor = Application.DocumentManager.MdiActiveDocument.Editor
            ' Runs the conversion loop with the BRAVETIX_FrmAds dialog. Unlike ExecuteConvert, it
            ' always replaces fonts, zooms to extents before plotting, does not empty the PDF
            ' folder, does not change system variables, and shows the list count, a 1 before each
            ' drawing, and the final PDF count in message boxes.
            Dim dialogX As New BRAVETIX_FrmAds()

            If Not InitForm(dialogX) Then Exit Sub

            Application.ShowModalDialog(dialogX)
            If dialogX.CanGo = True Then
                dialogX.CanGo = False

                MsgBox(PrintOptionsData.DwgList.Count)

                If PrintOptionsData.DwgList.Count > 0 Then
                    For Each tempPd As DwgPrintdata In PrintOptionsData.DwgList
                        Dim tempDoc As Document = Nothing
                        Try
                            MsgBox(1)
                            tempDoc = Application.DocumentManager.Open(tempPd.dwgFile, True)
                            ReplaceNotExistsStyleFile(tempDoc.AcadDocument)

                            ' ZoomExtents brings every entity into view before the drawing is
                            ' plotted.
                            tempDoc.AcadDocument.Application.ZoomExtents()
                            PrintOneDwg(tempPd.PrintLayout)
                            tempDoc.CloseAndDiscard()
                        Catch
                            ' An error closes the drawing without any message, and the loop goes
                            ' on with the next drawing.
                            If tempDoc IsNot Nothing Then tempDoc.CloseAndDiscard()
                        End Try
                    Next
                    MsgBox(PrintOptionsData.OutPdfCount)
                End If

            End If

        End Sub

        Public Sub PrintOneLayout()
            ' Clears boxes left over from the previous layout or drawing before this layout is
            ' scanned.
            topLevelExtents.Clear()

            Dim db As Database = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase
            Dim tm As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
            ' Only reads happen inside this transaction; it ends without Commit, so the database
            ' is left unchanged.
            Using trans As Transaction = tm.StartTransaction()


                Dim acadApp As Interop.AcadApplication
                Dim btb As BlockTable
                Dim LayoutId As ObjectId
                Dim ThisDrawing As Interop.AcadDocument

                acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
                ThisDrawing = acadApp.ActiveDocument
                btb = trans.GetObject(db.BlockTableId, OpenMode.ForRead)
                ' Builds a managed ObjectId from the COM ObjectID of the active layout's block, so
                ' SeparateOneSpace scans whichever layout PrintOneDwg has just made active.
                LayoutId = New ObjectId(ThisDrawing.ActiveLayout.Block.ObjectID)

                If PrintOptionsData.AutoSeparate Then
                    SeparateOneSpace(LayoutId, trans)
                Else
                    topLevelExtents.Clear()
                End If

                ' When detection is off or finds no frame, the drawing extents from GetLimits are
                ' plotted as one frame, as long as their area is above 1e-7.
                If topLevelExtents.Count <= 0 Then
                    Dim tempEnv As GisSharpBlog.NetTopologySuite.Geometries.Envelope = GetLimits()
                    If tempEnv.Area > 0.0000001 Then topLevelExtents.Add(tempEnv)
                End If

                ' 打印这张图纸
                Dim tuFu As String
                Dim pdfFileName As String
                For Each env As GeoAPI.Geometries.IEnvelope In topLevelExtents
                    ' The string compared here is the dialog's option for automatic sheet
                    ' detection; any other selection is used for every frame as is.
                    If PrintOptionsData.AppointTuFu = "自动判断图幅" Then
                        tuFu = GetTuFu(env)
                    Else
                        tuFu = PrintOptionsData.AppointTuFu
                    End If


                    If ComPlotLayout(ThisDrawing, PrintOptionsData.PlotConfigName, tuFu, env) Then
                        ' FullName is the drawing's path, from which MovePlotPdfFile takes the PDF
                        ' name and the parent folder. When it is blank, the bare drawing name
                        ' stored by ExecuteConvert is used instead.
                        pdfFileName = ThisDrawing.FullName
                        If String.IsNullOrEmpty(pdfFileName.Trim) Then pdfFileName = PrintOptionsData.CurrentDwgFile
                        ' Only plots that PlotToDevice reports as successful, and whose PDF
                        ' MovePlotPdfFile moved, are counted.
                        MovePlotPdfFile(pdfFileName, PrintOptionsData.AutoSaveDir, tuFu)
                    End If
                Next


            End Using

        End Sub

        Public Function GetLimits() As GeoAPI.Geometries.IEnvelope

            Dim acadApp As Interop.AcadApplication
            Dim ExtMin As Object
            Dim ExtMax As Object
            Dim ThisDrawing As Interop.AcadDocument

            acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            ThisDrawing = acadApp.ActiveDocument

            'Get the extents for the drawing
            ExtMin = ThisDrawing.GetVariable("extmin")
            ' GetVariable returns each value as a point array, from which X and Y are read.
            ExtMax = ThisDrawing.GetVariable("extmax")
            ' EXTMIN and EXTMAX are the drawing extents. The Envelope
            ' arguments follow the order x1, x2, y1, y2.
            Return New GisSharpBlog.NetTopologySuite.Geometries.Envelope(CType(ExtMin(0), Double), CType(ExtMax(0), Double), CType(ExtMin(1), Double), CType(ExtMax(1), Double))

        End Function

        ''' <summary>
        ''' 输出一个DWG的PDF
        ''' </summary>
        ''' <param name="PrintLayout"></param>
        ''' <remarks></remarks>
        Public Sub PrintOneDwg(ByVal PrintLayout As Boolean)
            Dim acadApp As Interop.AcadApplication
            Dim ptlx As Interop.Common.AcadLayout
            Dim ThisDrawing As Interop.AcadDocument
            acadApp = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication
            ThisDrawing = acadApp.ActiveDocument
            ' LocalMediaNames is also cleared by ComPlotLayout before every plot.
            LocalMediaNames.Clear()
            If PrintLayout Then
                ' Layout names are compared case-sensitively with "Model". Every other layout is
                ' made active and plotted in turn, so each one yields its own set of frames and
                ' PDFs.
                For Each ptlx In ThisDrawing.Layouts

                    If ptlx.Name = "Model" Then
                    Else
                        ThisDrawing.ActiveLayout = ptlx
                        PrintOneLayout()

                    End If
                Next
            Else
                ' Model space is made active before plotting.
                ThisDrawing.ActiveSpace = Interop.Common.AcActiveSpace.acModelSpace
                PrintOneLayout()

            End If

        End Sub

        ''' <summary>
        ''' 按指定范围打印当前布局
        ''' </summary>
        ''' <param name="ThisDrawing"></param>
        ''' <param name="PlotName"></param>
        ''' <param name="TuFu"></param>
        ''' <param name="rect"></param>
        ''' <remarks></remarks>
        Public Function ComPlotLayout(ByVal ThisDrawing As Interop.AcadDocument, ByVal PlotName As String, ByVal TuFu As String, ByVal rect As GeoAPI.Geometries.IEnvelope) As Boolean
            ' The window corners are two-element arrays (indices 0 and 1) holding X and Y, as
            ' SetWindowToPlot expects.
            Dim lowerL(1) As Double
            Dim upperR(1) As Double
            Dim file_type As String
            Dim strBuf As String

            Try
                lowerL(0) = rect.MinX
                lowerL(1) = rect.MinY

                upperR(0) = rect.MaxX
                upperR(1) = rect.MaxY

                ' PSTYLEMODE 0 means the drawing uses named plot styles, so the table name gets
                ' ".stb"; any other value means colour-dependent styles and ".ctb".
                Dim PSTYLEMODE As Integer = CInt(ThisDrawing.GetVariable("PSTYLEMODE"))
                If PSTYLEMODE = 0 Then
                    file_type = ".stb"
                Else
                    file_type = ".ctb"
                End If
                With ThisDrawing

                    .ActiveLayout.ConfigName = PlotName

                    ' Reload plot devices to synchronize with system plot configuration changes made external to this drawing
                    .ActiveLayout.RefreshPlotDeviceInfo()

                    'Set PaperUnits to mm
                    .ActiveLayout.PaperUnits = Interop.Common.AcPlotPaperUnits.acMillimeters

                    'Set window boundary
                    .ActiveLayout.SetWindowToPlot(lowerL, upperR)

                    ' 设置打印范围为窗口
                    .ActiveLayout.PlotType = Interop.Common.AcPlotType.acWindow

                    ' 设置横向打印
                    If rect.Width >= rect.Height Then
                        ' Wide frames are rotated 90 degrees, and tall frames are left
                        ' unrotated.
                        .ActiveLayout.PlotRotation = Interop.Common.AcPlotRotation.ac90degrees
                    Else

                        .ActiveLayout.PlotRotation = Interop.Common.AcPlotRotation.ac0degrees
                    End If

                    ' 设置按样式打印
                    .ActiveLayout.PlotWithPlotStyles = True


                    ' 设置符合纸张尺寸
                    .ActiveLayout.UseStandardScale = True
                    ' Scale to fit combined with CenterPlot fills the chosen sheet with the window
                    ' no matter what the drawing's units are.
                    .ActiveLayout.StandardScale = Interop.Common.AcPlotScale.acScaleToFit

                    ' Center the plot
                    .ActiveLayout.CenterPlot = True

                    ' Set the plot style table chosen by the user
                    .ActiveLayout.StyleSheet = PrintOptionsData.PrintStyleTable & file_type
                    ' Cleared on each call so names from a previously chosen device do not mix
                    ' with the current device's media.
                    LocalMediaNames.Clear()
                    ' The returned canonical media names do not contain spaces, not like the media names in the media name properties.
                    Dim CanonicalMediaNames As Object = .ActiveLayout.GetCanonicalMediaNames()
                    If Not CanonicalMediaNames Is Nothing Then
                        If IsArray(CanonicalMediaNames) Then
                            Dim index As Integer
                            For index = 0 To UBound(CanonicalMediaNames)
                                strBuf = .ActiveLayout.GetLocaleMediaName(CanonicalMediaNames(index)).ToString.ToUpper
                                ' Keys are the trimmed, upper-cased locale names. Two media whose
                                ' locale names become equal make Add throw, and that exception
                                ' reaches the caller.
                                If Not strBuf.Trim = "" And Not CanonicalMediaNames(index).ToString.Trim = "" Then LocalMediaNames.Add(strBuf.Trim, CanonicalMediaNames(index).trim)
                            Next
                        Else
                        End If
                    Else
                    End If

                    If PrintOptionsData.AppointTuFu = "自动判断图幅" Then
                        ' The sheet name must equal a locale media name of the device, e.g. "A3";
                        ' otherwise the lookup throws and the drawing's remaining frames are not
                        ' plotted.
                        .ActiveLayout.CanonicalMediaName = LocalMediaNames.Item(TuFu.Trim.ToUpper)
                    Else
                        ' The selected sheet name is used verbatim, so it must already be written
                        ' the way the upper-cased keys are.
                        .ActiveLayout.CanonicalMediaName = LocalMediaNames(PrintOptionsData.AppointTuFu)
                    End If


                    ' ..Then get the Plot object and plot:
                    Return .Plot.PlotToDevice()

                End With
            Catch aE As Autodesk.AutoCAD.Runtime.Exception
                ' AutoCAD runtime errors are passed on unchanged, and other exceptions are not
                ' caught here either; ExecuteConvert's loop reports them for each drawing.
                Throw aE
            End Try

        End Function

        Public Sub MovePlotPdfFile(ByVal dwgName As String, ByVal SavePath As String, ByVal tufu As String)
            ' Waits for the plotted PDF, which may not appear; in that case an empty name is
            ' returned and nothing is moved below.
            Dim FileName As String = GetPDFFileName()
            Dim newName As String = System.IO.Path.GetFileNameWithoutExtension(dwgName)

            If PrintOptionsData.IsAddTuFu Then
                If PrintOptionsData.AddTuFuInLast Then
                    ' With IsAddTuFu on, the sheet name is joined with "-", e.g. "plan-A3" when
                    ' added at the end or "A3-plan" when added at the start.
                    newName = newName & "-" & tufu
                Else
                    newName = tufu & "-" & newName
                End If
            End If

            Dim realSavePath As String = SavePath.Trim

            ' SavePath must not be blank, or Substring throws; a trailing backslash is added when
            ' missing.
            If Not realSavePath.Substring(realSavePath.Length - 1, 1) = "\" Then realSavePath += "\"
            If PrintOptionsData.IsKeepDirectory Then
                ' Keeps the drawing's parent folder name, e.g. D:\proj\site\plan.dwg goes to a
                ' subfolder "site" under the save path, which is created if needed.
                Dim subDirString As String = System.IO.Directory.GetParent(dwgName).Name
                realSavePath += subDirString
                If Not System.IO.Directory.Exists(realSavePath) Then System.IO.Directory.CreateDirectory(realSavePath)
                realSavePath += "\"
            End If


            newName = realSavePath & newName

            Dim counter As Integer = 1
            ' Adds a counter until the name is free: when plan-A3.pdf exists, plan-A3(1) is tried;
            ' when that exists too, the "(1)" is cut and plan-A3(2) is tried, and so on.
            While System.IO.File.Exists(newName & ".pdf")
                Dim lastSuffix As String = "(" & (counter - 1).ToString & ")"
                If newName.Length > lastSuffix.Length AndAlso newName.EndsWith(lastSuffix) Then
                    newName = newName.Substring(0, newName.Length - lastSuffix.Length) & "(" & counter.ToString & ")"
                Else
                    newName = newName & "(" & counter.ToString & ")"
                End If
                counter += 1
            End While
            newName = newName & ".pdf"
            ' Move is retried while the source still exists, for five seconds at most (the printer
            ' may still hold the file); then its error is passed on. An empty FileName does not
            ' exist, so nothing is moved.
            Dim tries As Integer = 0
            Do While System.IO.File.Exists(FileName)
                Try
                    System.IO.File.Move(FileName, newName)
                    ' Counted once per file moved; after a successful Move the source no longer
                    ' exists, so the loop ends.
                    PrintOptionsData.OutPdfCount += 1
                Catch ex As Exception
                    tries += 1
                    If tries >= 50 Then Throw
                    System.Threading.Thread.Sleep(100)
                End Try
            Loop


        End Sub

        Private Sub ExecuteConvert(ByVal isReplaceShx As Boolean)
            Try
                ' Every PDF in the printer output folder must be removed first, because
                ' GetPDFFileName treats any PDF found there as the one just plotted. Declining, or
                ' failing to delete, ends the conversion.
                Dim files As String() = Directory.GetFiles(PrintOptionsData.PrintOutPdf, "*.pdf")

                If (files.Length > 0) Then
                    If (MsgBox(PrintOptionsData.PrintOutPdf & " 下的PDF文件将被全部删除，是否继续？", MsgBoxStyle.YesNo, "警告") = MsgBoxResult.Yes) Then

                        Try
                            For Each file As String In files
                                System.IO.File.Delete(file)
                            Next
                        Catch ex As Exception
                            Autodesk.AutoCAD.ApplicationServices.Application.ShowAlertDialog("无法删除文件！")
                            Exit Sub
                        End Try

                    Else
                        Exit Sub
                    End If
                End If

                Dim SavedPROXYNOTICE As Object = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("PROXYNOTICE")
                ' PROXYNOTICE 0 keeps the proxy-object notice from appearing while drawings are
                ' opened. Both system variables are saved first and restored after the loop.
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("PROXYNOTICE", 0)
                ' With BACKGROUNDPLOT at 0, PlotToDevice plots in the foreground and returns only
                ' when the plot is done. The old value is put back after the loop too.
                Dim SavedBACKGROUNDPLOT As Object = Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("BACKGROUNDPLOT")
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("BACKGROUNDPLOT", 0)

                If PrintOptionsData.DwgList.Count > 0 Then
                    For Each tempPd As DwgPrintdata In PrintOptionsData.DwgList
                        Dim tempDoc As Document = Nothing
                        Try
                            ' Drawings open read-only and are closed with CloseAndDiscard, also when
                            ' they fail. Font replacement and layout plot settings are never saved
                            ' to the source file.
                            tempDoc = Application.DocumentManager.Open(tempPd.dwgFile, True)
                            ' The bare name, without folder or extension, serves as the PDF name
                            ' when the drawing's FullName is blank.
                            PrintOptionsData.CurrentDwgFile = System.IO.Path.GetFileNameWithoutExtension(tempPd.dwgFile)
                            ' Font replacement runs only when chosen in the dialog, and before
                            ' plotting, so the regenerated text is what gets plotted.
                            If isReplaceShx Then ReplaceNotExistsStyleFile(tempDoc.AcadDocument)
                            PrintOneDwg(tempPd.PrintLayout)
                            tempDoc.CloseAndDiscard()
                        Catch ex As Exception
                            ' An error in one drawing shows its message and closes that drawing,
                            ' and the loop goes on with the next one.
                            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
                            If tempDoc IsNot Nothing Then tempDoc.CloseAndDiscard()
                        End Try
                    Next
                End If
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("PROXYNOTICE", SavedPROXYNOTICE)
                Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("BACKGROUNDPLOT", SavedBACKGROUNDPLOT)
                ' The result dialog shows how many PDFs were moved into the output folder.
                Dim resultForm As New Form2(PrintOptionsData.OutPdfCount.ToString)
                resultForm.ShowDialog()

            Catch ex As Exception
                ' Errors outside the per-drawing loop, e.g. when the PDF folder cannot be listed,
                ' end the whole conversion with this alert.
                Autodesk.AutoCAD.ApplicationServices.Application.ShowAlertDialog("转换图纸失败：" & ex.Message)

            End Try

        End Sub

    End Class
End Namespace
