' Adds an AutoCAD command that plots every sheet found in a list of drawings to a PDF printer
' device and files the resulting PDFs under names built from the drawing names. DWG2PDFCommand
' gets a licence flag from GetRightFlag, fills one of two option forms through InitForm, and on
' confirmation calls ExecuteConvert. ExecuteConvert opens each drawing read-only and calls
' PrintOneDwg, which runs PrintOneLayout once for each space it plots. PrintOneLayout detects
' sheet rectangles (SeparateOneSpace and AddBoxInList, collected in topLevelExtents), picks a
' paper size (GetTuFu), plots each sheet (ComPlotLayout) and moves the new PDF (MovePlotPdfFile).
' User options and counters travel through the shared PrintOptionsData, while topLevelExtents and
' LocalMediaNames are instance state that each step clears and refills, so the steps must run in
' this order.
Imports System
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.DatabaseServices
Imports OpenMode = Autodesk.AutoCAD.DatabaseServices.OpenMode
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Microsoft.VisualBasic
Imports Autodesk.AutoCAD
Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.Interop
Imports Autodesk.AutoCAD.Interop.Common
Imports GisSharpBlog.NetTopologySuite.Geometries
Imports GeoAPI.Geometries
Imports System.Security.Cryptography
Imports AppRole

Namespace DWG2PDF

    ''' <summary>
    ''' Holds the state shared by the sheet-detection, plotting and file-moving helpers during one
    ''' command run.
    ''' </summary>
    Public Class DWG2PDF_Commands

        ''' <summary>
        ''' Set by InitForm to a plot configuration named "DWG2PDF" added to the active document; it
        ''' is used only to list device names and plot style table names.
        ''' </summary>
        Private oplot As AcadPlotConfiguration                       '打印设置对象
        Private MediaIndex As Integer                                '记录纸张类型
        ''' <summary>
        ''' Candidate sheet rectangles in drawing units. AddBoxInList grows and merges them,
        ''' SeparateOneSpace reduces them to the outermost ones, and PrintOneLayout plots each one
        ''' that is left.
        ''' </summary>
        Private topLevelExtents As New List(Of IEnvelope)            '为了提高做一个存储box的List
        Private foxitPdfFolder As String                             '存储福昕要打印成的PDF文件夹
        Private Const APP_VER As String = "3.3.4.20121113_Release"       '程序版本
        Private Const APP_HELP As String = "\DWG批转PDF工具用户手册V3.3.2.pdf"

        ''' <summary>
        ''' Expected lowercase hex MD5 of the loaded AppRole assembly file. GetRightFlag returns -1
        ''' unless the computed hash equals this string exactly.
        ''' </summary>
        Private App_MD5 As String = "a597dda5116ebfe85266e5525bd90ec6"         'MD5值
        ''' <summary>
        ''' Folder of this assembly; GetRightFlag builds the image path from it.
        ''' </summary>
        Private strPath As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)    '根路径
        Private APP_NAME As String = "DWG批转PDF工具"
        ''' <summary>
        ''' Maps each upper-cased, trimmed local paper name of the current device to its canonical
        ''' name. ComPlotLayout rebuilds it before every plot, and keys such as "A3" must match the
        ''' paper names that GetTuFu returns.
        ''' </summary>
        Private LocalMediaNames As New Dictionary(Of String, String)                     '用作将"自动判断图幅直接转换为AutoCAD自带的纸张"
        ''' <summary>
        ''' 0 leads to BRAVETIX_FrmAds, 1 to BRAVETIX_FrmNoAds, and any other value ends the
        ''' command.
        ''' </summary>
        Private RightNumber As Integer = -1                                                    '判断是否需要显示广告说明
        ''' <summary>
        ''' Starts at 0 and becomes 1 on the first GetRightFlag call, so CheckForUpdate runs only
        ''' once for each instance.
        ''' </summary>
        Private num As Integer = 0                                                             '计算打开多少次
        ''' <summary>
        ''' The value of num taken before GetRightFlag increments it. It is handed to the form as
        ''' num, so it is 0 on the first run and 1 on later ones.
        ''' </summary>
        Private bs As Integer = 0

        '注册命令
        <CommandMethod("DWG2PDF", CommandFlags.Session)> _
        Public Sub DWG2PDFCommand()
            ' This call also runs the one-time update check before the licence check.
            RightNumber = GetRightFlag()
            ' Only 0 and 1 continue; the -1 failure result ends the command without a message
            ' because GetRightFlag shows none.
            If RightNumber < 0 Or RightNumber > 1 Then Exit Sub

            ' Published to the shared options so that code outside this class can read the flag.
            PrintOptionsData.RightNum = RightNumber
            If RightNumber = 0 Then
                Dim BRAVETIXForm As New BRAVETIX_FrmAds()
                BRAVETIXForm.num = bs
                BRAVETIXForm._RightFlag = RightNumber
                ' InitForm has already shown its own message when it returns False, so the command
                ' simply stops here.
                If Not InitForm(BRAVETIXForm) Then
                    Exit Sub
                End If
                ' Blocks until the form closes. CanGo tells whether the user confirmed the
                ' conversion.
                Application.ShowModalDialog(BRAVETIXForm)

                If BRAVETIXForm.CanGo Then
                    BRAVETIXForm.CanGo = False
                    '执行转换
                    ExecuteConvert(BRAVETIXForm.IsReplaceShx)
                End If

            ElseIf RightNumber = 1 Then
                ' Same flow as the flag-0 branch, using the form type without the extra panel.
                Dim BRAVETIXForm1 As New BRAVETIX_FrmNoAds()
                BRAVETIXForm1._RightFlag = RightNumber
                If Not InitForm(BRAVETIXForm1) Then
                    Exit Sub
                End If
                Application.ShowModalDialog(BRAVETIXForm1)

                If BRAVETIXForm1.CanGo Then
                    BRAVETIXForm1.CanGo = False
                    '执行转换
                    ExecuteConvert(BRAVETIXForm1.IsReplaceShx)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Returns 1 when RoleConfig.CheckRole passes, and 0 when it fails but RoleConfig.Start
        ''' returns "1". It returns -1 when no AppRole assembly is loaded, when its hash differs
        ''' from App_MD5, when Start returns anything else, or when any step throws.
        ''' </summary>
        Private Function GetRightFlag() As Integer
            bs = num
            If num = 0 Then
                CheckForUpdate()
                num += 1
            End If

            GetRightFlag = -1
            Try
                Dim assemblyPath As String = ""
                Dim Assemblys() As Assembly
                Assemblys = System.AppDomain.CurrentDomain.GetAssemblies
                Dim ASet As Assembly
                ' Takes the first loaded assembly whose full name starts with "APPROLE" in any
                ' case; the length check keeps Substring from throwing on short names.
                For Each ASet In Assemblys
                    If ASet.FullName.Length >= 7 AndAlso ASet.FullName.Substring(0, 7).ToUpper = "APPROLE" Then
                        assemblyPath = ASet.Location
                        Exit For
                    End If
                Next
                If assemblyPath.Length > 0 Then
                    ' The hash is lower-cased before the comparison, so the case returned by
                    ' GetMd5Hash does not matter.
                    If RoleConfig.GetMd5Hash(assemblyPath).ToLower = App_MD5 Then
                        ' These are set on the RoleConfig type itself, before an instance is
                        ' created and checked.
                        RoleConfig.Pid = "1"
                        RoleConfig.Version = APP_VER
                        RoleConfig.AppName = APP_NAME
                        RoleConfig.ImgPath = strPath & "\dwg2pdf.gif"
                        RoleConfig.Pname = "DWG2PDF"
                        Dim rolecenter As New RoleConfig
                        If rolecenter.CheckRole = True Then
                            GetRightFlag = 1
                            Exit Function
                        End If
                        Dim sRight As String
                        ' Start is reached only after CheckRole has failed; any answer other than
                        ' "1" leaves the result at -1.
                        sRight = rolecenter.Start
                        If sRight = "1" Then
                            GetRightFlag = 0
                        End If

                    Else
                        GetRightFlag = -1
                    End If
                Else
                    GetRightFlag = -1
                End If
            Catch ex As System.Exception
                GetRightFlag = -1
            End Try
        End Function


        ''' <summary>
        ''' Keep in step with the overload for BRAVETIX_FrmNoAds, which differs only in form type.
        ''' Shows the error and returns False on any exception.
        ''' </summary>
        Private Overloads Function InitForm(ByRef frm As BRAVETIX_FrmAds) As Boolean
            ' The result stays True unless an exception reaches the Catch block.
            InitForm = True
            Try
                ' Adds a plot configuration to the active document's PlotConfigurations, typed
                ' after the active layout. It is kept in oplot for the device and style-table
                ' queries below.
                oplot = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.PlotConfigurations.Add("DWG2PDF", Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.ActiveLayout.ModelType)
                ' The device list comes back as a COM variant array, so it is held as Object and
                ' enumerated late-bound.
                Dim Existconfigname As Object = oplot.GetPlotDeviceNames
                Dim onename As String
                frm.cmbPlotConfigNames.Items.Clear()
                For Each onename In Existconfigname
                    'ADDGBK AND ADDADOBE :选择添加PDFFACTORY or ADOBE 
                    If onename.ToLower.Contains("pdffactory") Or onename.ToLower.Contains("adobe") Or onename.ToLower.Contains("pdfcreator") Then
                        frm.cmbPlotConfigNames.Items.Add(onename)
                    End If

                Next

                Dim PlotStyleNames() As String = oplot.GetPlotStyleTableNames
                Dim oneStyleNames As String
                Dim i As Integer

                frm.cmbPlotStyleSheet.Items.Clear()

                For i = 0 To PlotStyleNames.Length - 1
                    ' Cuts off the last four characters, the ".ctb" or ".stb" extension, because
                    ' ComPlotLayout appends the extension that matches PSTYLEMODE. For example,
                    ' "monochrome.ctb" and "monochrome.stb" both become "monochrome" and appear
                    ' only once. Every name must be at least four characters long.
                    oneStyleNames = PlotStyleNames(i).Substring(0, PlotStyleNames(i).Length - 4)
                    If frm.cmbPlotStyleSheet.Items.Contains(oneStyleNames) Then
                    Else
                        frm.cmbPlotStyleSheet.Items.Add(oneStyleNames)
                    End If
                Next
                frm.cmbAppointTuFu.SelectedIndex = 0
                If frm.cmbPlotStyleSheet.Items.Count > 0 Then
                    frm.cmbPlotStyleSheet.SelectedIndex = 0
                End If
                ' Prefers the first device whose name contains "pdfcreator"; when none matches,
                ' the device combo is left without a selection.
                If frm.cmbPlotConfigNames.Items.Count > 0 Then
                    For i = 0 To frm.cmbPlotConfigNames.Items.Count - 1
                        If frm.cmbPlotConfigNames.Items.Item(i).ToString.ToLower.Contains("pdfcreator") Then
                            '选择输出到pdfcretor
                            frm.cmbPlotConfigNames.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If
            Catch ex As System.Exception
                ' The message is shown here and False is returned so that the command ends without
                ' plotting.
                MsgBox("初始化失败：" & ex.Message, MsgBoxStyle.Information, "警告")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Fills BRAVETIX_FrmNoAds with the same steps as the other overload; the declared type of
        ''' the argument selects this overload on the flag-1 path.
        ''' </summary>
        Private Overloads Function InitForm(ByRef frm As BRAVETIX_FrmNoAds) As Boolean
            InitForm = True
            Try
                oplot = Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.PlotConfigurations.Add("DWG2PDF", Autodesk.AutoCAD.ApplicationServices.Application.AcadApplication.ActiveDocument.ActiveLayout.ModelType)
                Dim Existconfigname As Object = oplot.GetPlotDeviceNames
                Dim onename As String
                frm.cmbPlotConfigNames.Items.Clear()
                For Each onename In Existconfigname
                    'ADDGBK AND ADDADOBE :选择添加PDFFACTORY or ADOBE 
                    If onename.ToLower.Contains("pdffactory") Or onename.ToLower.Contains("adobe") Or onename.ToLower.Contains("pdfcreator") Then
                        frm.cmbPlotConfigNames.Items.Add(onename)
                    End If

                Next

                Dim PlotStyleNames() As String = oplot.GetPlotStyleTableNames
                Dim oneStyleNames As String
                Dim i As Integer

                frm.cmbPlotStyleSheet.Items.Clear()

                For i = 0 To PlotStyleNames.Length - 1
                    oneStyleNames = PlotStyleNames(i).Substring(0, PlotStyleNames(i).Length - 4)
                    If frm.cmbPlotStyleSheet.Items.Contains(oneStyleNames) Then
                    Else
                        frm.cmbPlotStyleSheet.Items.Add(oneStyleNames)
                    End If
                Next
                frm.cmbAppointTuFu.SelectedIndex = 0
                If frm.cmbPlotStyleSheet.Items.Count > 0 Then
                    frm.cmbPlotStyleSheet.SelectedIndex = 0
                End If
                If frm.cmbPlotConfigNames.Items.Count > 0 Then
                    For i = 0 To frm.cmbPlotConfigNames.Items.Count - 1
                        If frm.cmbPlotConfigNames.Items.Item(i).ToString.ToLower.Contains("pdfcreator") Then
                            '选择输出到pdfcretor
                            frm.cmbPlotConfigNames.SelectedIndex = i
                            Exit For
                        End If
                    Next
                End If
            Catch ex As System.Exception
                MsgBox("初始化失败：" & ex.Message, MsgBoxStyle.Information, "警告")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' 获得输出PDF文件的完整路径(彩色福昕PDF打印机)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetPDFFileName() As String

            ' Polls the output folder up to 8,000,000 times, without pausing, until the printer
            ' has written at least one PDF. It returns the first file found, or "" if none
            ' appears. ExecuteConvert empties the folder first and MovePlotPdfFile moves each file
            ' out, so the folder should hold only the PDF from the current plot.
            Dim n As Long = 8000000
            Dim Files As String() = Directory.GetFiles(PrintOptionsData.PrintOutPdf, "*.pdf")

            While n > 0 And Files.Length <= 0
                n -= 1
                Files = Directory.GetFiles(PrintOptionsData.PrintOutPdf, "*.pdf")
            End While
            If Files.Length > 0 Then Return Files(0)
            Return ""
        End Function

        ''' <summary>
        ''' Sets the alternate font and gives every text style whose big font cannot be found the
        ''' big font "gbcbig.shx". This runs on the drawing opened read-only, and any error is shown
        ''' without stopping the conversion.
        ''' </summary>
        Private Sub ReplaceNotExistsStyleFile(ByVal ThisDrawing As AcadDocument)

            Try
                'set the font file to use if the file passed does not exist.
                ThisDrawing.Application.Preferences.Files.AltFontFile = "txt.shx"

                Dim textStyle As AcadTextStyle
                'reset all the styles bigfonts to "gbcbig.shx" if the bigfont passed doesn't exist
                For Each textStyle In ThisDrawing.TextStyles
                    ' A style with an empty BigFontFile also fails the lookup, because only a
                    ' folder path is tested, so it receives gbcbig.shx as well.
                    If Not SHXIsExists(textStyle.BigFontFile, ThisDrawing) Then
                        textStyle.BigFontFile = "gbcbig.shx"
                    End If
                Next
                'Redraw the background
                ThisDrawing.Regen(AcRegenType.acAllViewports)

            Catch ex As System.Exception
                MsgBox(ex.Message, MsgBoxStyle.Information, "警告")
            End Try
        End Sub

        '判断SHX文件是否存在
        Private Function SHXIsExists(ByVal filename As String, ByVal ThisDrawing As AcadDocument) As Boolean
            ' Searches every folder in the application's support path, and then the drawing's own
            ' folder, for the exact file name; subfolders are not searched.
            Try
                Dim supportpath As String = ThisDrawing.Application.Preferences.Files.SupportPath
                ' Splits on semicolons. For example, "a;b" gives {"a", "b"}.
                Dim pathsZ() As String = supportpath.Split(";"c)
                ' Grows the array by one slot, so {"a", "b"} becomes {"a", "b", Nothing}, and the
                ' next line puts the drawing's folder in that slot.
                ReDim Preserve pathsZ(pathsZ.Length)
                pathsZ(pathsZ.Length - 1) = ThisDrawing.Path

                Dim oneFile As String
                For Each oneFile In pathsZ
                    If File.Exists(oneFile & "\" & filename) Then
                        Return True
                    End If
                Next

                Return False
            Catch ex As System.Exception
                ' Any error counts as "missing", so the caller substitutes the font.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' 分图
        ''' </summary>
        ''' <param name="doc"></param>
        ''' <param name="isLayout"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Private Function SeparateDrawing(ByVal doc As Autodesk.AutoCAD.ApplicationServices.Document, Optional ByVal isLayout As Boolean = False) As Boolean
            ' Looks up paper space when isLayout is set, and model space otherwise, and runs
            ' SeparateOneSpace on it; the results end up in topLevelExtents. It returns False on
            ' any exception.
            Try
                Dim db As Database = doc.Database
                '执行分图函数
                Dim trans As Transaction = db.TransactionManager.StartTransaction
                Dim btb As BlockTable = DirectCast(trans.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                '按空间分图
                If (isLayout) Then
                    Dim spaceId As ObjectId = btb.Item(BlockTableRecord.PaperSpace)
                    SeparateOneSpace(spaceId, trans)
                Else
                    Dim spaceId As ObjectId = btb.Item(BlockTableRecord.ModelSpace)
                    SeparateOneSpace(spaceId, trans)
                End If

                Return True
            Catch ex As System.Exception
                Return False
            End Try
        End Function

        '对一个空间进行分图
        Private Sub SeparateOneSpace(ByVal spaceId As ObjectId, ByVal trans As Transaction)
            ' Reads every entity of one space record, adds the rectangles of the visible ones to
            ' topLevelExtents, and then reduces that list to its outermost rectangles.
            Dim ltr As BlockTableRecord = DirectCast(trans.GetObject(spaceId, OpenMode.ForRead), BlockTableRecord)
            Dim allEnts As New List(Of Entity)
            For Each entId As ObjectId In ltr
                Dim ent As Entity = DirectCast(trans.GetObject(entId, OpenMode.ForRead), Entity)
                allEnts.Add(ent)
                ' Erased and invisible entities add no rectangle.
                If ent.IsErased Or Not ent.Visible Then Continue For
                Dim ltSection As LayerTableRecord = DirectCast(trans.GetObject(ent.LayerId, OpenMode.ForRead), LayerTableRecord)
                ' Entities on frozen or switched-off layers are skipped, so hidden frames never
                ' become sheets.
                If ltSection.IsFrozen Or ltSection.IsOff Then Continue For
                AddBoxInList(ent)
            Next
            '过滤
            ltr.Dispose()
            Dim betterExtents As New List(Of IEnvelope)
            '在此进一步过滤  去除线和点
            For Each rect As IEnvelope In topLevelExtents
                ' Rectangles with zero width or zero height are dropped. For example, a line from
                ' (0,5) to (100,5) has MinY equal to MaxY.
                If (rect.MinX = rect.MaxX) Or (rect.MinY = rect.MaxY) Then Continue For
                betterExtents.Add(rect)
            Next
            ' The list is emptied here and refilled below with only the rectangles that survive
            ' the containment test.
            topLevelExtents.Clear()
            Dim i As Integer, j As Integer
            ' Keeps only envelopes not contained in another one, so a detail or title block inside
            ' a frame does not become a sheet of its own. Of two equal envelopes the first stays.
            For i = 0 To betterExtents.Count - 1
                Dim filtered As Boolean = False
                For j = 0 To betterExtents.Count - 1
                    ' Worked case: a frame A (0,0)-(420,297) and a title block B (300,0)-(420,50).
                    ' A contains B and B does not contain A, so B is filtered and only A is kept.
                    If (i <> j AndAlso betterExtents.Item(j).Contains(betterExtents.Item(i)) AndAlso (j < i OrElse Not betterExtents.Item(i).Contains(betterExtents.Item(j)))) Then
                        filtered = True
                        Exit For
                    End If
                Next
                If Not filtered Then
                    Me.topLevelExtents.Add(betterExtents.Item(i))
                End If
            Next
        End Sub

        ''' <summary>
        ''' GeomExtents throws for some entities. In that case the function leaves the Try block
        ''' without a Return and gives back the default Extents3d, with both corners at the origin.
        ''' </summary>
        Private Function GetEntBound(ByVal ent As Entity) As Extents3d
            Try
                Return ent.GeomExtents
            Catch ex As System.Exception
            End Try
        End Function
        ''' <summary>
        ''' 分图添加区域的选择方法
        ''' </summary>
        ''' <param name="ent"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function AddBoxInList(ByVal ent As Entity) As Boolean
            ' Adds the entity's rectangle to topLevelExtents, first absorbing every existing
            ' rectangle it overlaps. It returns False only when the entity has no usable extents.
            If Not ent Is Nothing Then
                '首先获取实体的坐标
                Dim ext As Extents3d = GetExent3d(ent, True)
                If ext.Equals(Nothing) Then Return False
                Dim min As Point3d = ext.MinPoint
                ' Degenerate extents, whose minimum point equals the maximum, add nothing. This
                ' includes the all-origin default value returned when no extents were obtained.
                If min.Equals(ext.MaxPoint) Then Return False
                ' Only X and Y are kept; the Z coordinate is dropped.
                Dim bigRect As IEnvelope = ToEnvelope(ext)
                Dim smallRect As IEnvelope = bigRect
                '如果范围已经重叠了, 则做一个合并
                Dim toMerge As New List(Of IEnvelope)
                Dim oneext As IEnvelope
                For Each oneext In topLevelExtents
                    Dim rect As IEnvelope = oneext.Intersection(smallRect)
                    If Not rect.IsNull Then
                        ' BigISsmall means the overlap has shrunk to a point; BuLing means it has
                        ' real area. For example, with A (0,0)-(10,10), a new box (10,10)-(20,20)
                        ' touches it at the point (10,10) and is merged. A new box (10,0)-(20,10)
                        ' shares the edge x=10 with zero area, so it stays separate.
                        Dim BigISsmall As Boolean = (rect.MaxX - rect.MinX <= 0.00001) And (rect.MaxY - rect.MinY <= 0.00001)
                        Dim BuLing As Boolean = rect.Area > 0.00001
                        ' A block reference never absorbs other rectangles and is added as its own
                        ' rectangle, but later non-block entities can still merge with it.
                        If (BigISsmall Or BuLing) AndAlso Not TypeOf ent Is BlockReference Then
                            toMerge.Add(oneext)
                        End If
                    End If
                Next

                Dim rect1 As IEnvelope
                For Each rect1 In toMerge
                    ' Every overlapped rectangle is unioned in and removed, so an entity that
                    ' bridges two separate sheets joins them into one rectangle.
                    bigRect = bigRect.Union(rect1)
                    topLevelExtents.Remove(rect1)
                Next
                topLevelExtents.Add(bigRect)
            End If
            ' Also returns True when ent is Nothing.
            Return True
        End Function

        ''' <summary>
        ''' A variant of AddBoxInList that takes extents from GetEntBound for any entity type,
        ''' rejects invisible entities, and treats an overlap as real once its area exceeds
        ''' 0.0000001.
        ''' </summary>
        Private Function NewAddBoxInList(ByVal ent As Entity) As Boolean
            If Not ent Is Nothing Then
                Dim ExtentsBox As Extents3d = GetEntBound(ent)
                ' isOk is True when the entity is to be rejected.
                Dim isOk As Boolean = ExtentsBox.Equals(Nothing) Or (Not ent.Visible)
                Dim min As Point3d = ExtentsBox.MinPoint
                If isOk Or min.Equals(ExtentsBox.MaxPoint) Then Return False
                Dim bigRect As IEnvelope = ToEnvelope(ExtentsBox)
                Dim smallRect As IEnvelope = bigRect
                '如果范围已经重叠了, 则做一个合并
                Dim toMerge As New List(Of IEnvelope)
                Dim oneext As IEnvelope
                For Each oneext In topLevelExtents
                    Dim rect As IEnvelope = oneext.Intersection(smallRect)
                    If Not rect.IsNull Then
                        Dim BigISsmall As Boolean = (rect.MaxX - rect.MinX <= 0.00001) And (rect.MaxY - rect.MinY <= 0.00001)
                        Dim BuLing As Boolean = rect.Area > 0.0000001
                        If (BigISsmall Or BuLing) AndAlso Not TypeOf ent Is BlockReference Then
                            toMerge.Add(oneext)
                        End If
                    End If
                Next

                Dim rect1 As IEnvelope
                For Each rect1 In toMerge
                    bigRect = bigRect.Union(rect1)
                    topLevelExtents.Remove(rect1)
                Next
                topLevelExtents.Add(bigRect)
            End If
            Return True
        End Function

        ''' <summary>
        ''' 获取边界
        ''' </summary>
        ''' <param name="ent"></param>
        ''' <param name="LineZhi"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetExent3d(ByVal ent As Entity, ByVal LineZhi As Boolean) As Extents3d
            ' Decides which entities count for sheet detection. Block references and curves count;
            ' when LineZhi is set, a line whose X and Y both change, such as (0,0)-(10,5), is
            ' excluded while (0,0)-(10,0) is kept. Leaders are excluded even though they are
            ' curves. Any other entity falls through without a Return and gets the default
            ' Extents3d.
            Dim bis As Boolean = False
            If TypeOf ent Is BlockReference Then bis = True
            If TypeOf ent Is Curve Then bis = True
            If TypeOf ent Is Line And LineZhi = True Then '排除剖面线
                Dim mline As Line = DirectCast(ent, Line)
                If (Not mline.StartPoint.Coordinate(0) = mline.EndPoint.Coordinate(0)) And (Not mline.StartPoint.Coordinate(1) = mline.EndPoint.Coordinate(1)) Then

                    bis = False

                End If
            End If
            If TypeOf ent Is Leader Then bis = False
            If bis = True Then
                Try
                    ' A block reference uses its GeomExtents directly, so a failure here is caught
                    ' below and also gives the default value.
                    If TypeOf ent Is BlockReference Then
                        Return DirectCast(ent, BlockReference).GeomExtents
                    Else
                        Return (GetEntBound(ent))
                    End If
                Catch ex As System.Exception
                    Return Nothing
                End Try
            End If

        End Function

        ''' <summary>
        ''' Same selection as GetExent3d, except that Viewport entities also count and every
        ''' accepted entity goes through GetEntBound.
        ''' </summary>
        Private Function NewGetExent3d(ByVal ent As Entity, ByVal LineZhi As Boolean) As Extents3d
            Dim bis As Boolean = False
            If TypeOf ent Is Viewport Then bis = True
            If TypeOf ent Is BlockReference Then bis = True
            If TypeOf ent Is Curve Then bis = True
            If TypeOf ent Is Line And LineZhi = True Then '排除剖面线
                Dim mline As Line = DirectCast(ent, Line)
                If (Not mline.StartPoint.Coordinate(0) = mline.EndPoint.Coordinate(0)) And (Not mline.StartPoint.Coordinate(1) = mline.EndPoint.Coordinate(1)) Then

                    bis = False

                End If
            End If
            If TypeOf ent Is Leader Then bis = False
            If bis = True Then
                Try
                    Return (GetEntBound(ent))
                Catch ex As System.Exception
                    Return Nothing
                End Try
            End If
        End Function

        ''' <summary>
        ''' 根据界线定图幅
        ''' </summary>
        ''' <param name="rect"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetTuFu(ByVal rect As IEnvelope) As String
            ' Orders the rectangle so that Width is the short side and Height the long side, each
            ' rounded to whole units half away from zero. It tries the exact ISO A sizes first and
            ' then falls back to the ratio lookup. For example, 420.3 x 297.2 gives Width 297 and
            ' Height 420, so the result is "A3". It returns "" when an exception occurs.
            Dim tufu As String = ""
            Try
                Dim Width As Integer
                Dim Height As Integer
                If rect.Height > rect.Width Then
                    Width = CInt(Math.Round(rect.Width, MidpointRounding.AwayFromZero))
                    Height = CInt(Math.Round(rect.Height, MidpointRounding.AwayFromZero))
                Else
                    Width = CInt(Math.Round(rect.Height, MidpointRounding.AwayFromZero))
                    Height = CInt(Math.Round(rect.Width, MidpointRounding.AwayFromZero))
                End If
                Dim tt As Integer = IsStandTuFu(Width, Height)
                If tt >= 0 Then
                    tufu = "A" + tt.ToString
                    Return tufu
                End If
                ' With no exact match, the long/short ratio, which is at least 1, picks the
                ' closest size from the ini file. For example, 500 x 300 passes 1.667.
                tufu = GetApproachTuFu(Height / Width)
            Catch ex As System.Exception
            End Try
            Return tufu
        End Function

        ''' <summary>
        ''' Returns the A-series number for a short side sl and long side ll, or -1. Because the
        ''' values are integers, the 0.1 tolerance means they must be exactly equal. The string test
        ''' also matches scaled sheets: sl 2100 and ll 2970 contain "210" and "297", so the result
        ''' is 4.
        ''' </summary>
        Private Function IsStandTuFu(ByVal sl As Integer, ByVal ll As Integer) As Integer
            If Math.Abs(sl - 210) < 0.1 And Math.Abs(ll - 297) < 0.1 Or (sl.ToString.Contains("210") And ll.ToString.Contains("297")) Then Return 4
            If Math.Abs(sl - 297) < 0.1 And Math.Abs(ll - 420) < 0.1 Or (sl.ToString.Contains("297") And ll.ToString.Contains("420")) Then Return 3
            If Math.Abs(sl - 420) < 0.1 And Math.Abs(ll - 594) < 0.1 Or (sl.ToString.Contains("420") And ll.ToString.Contains("594")) Then Return 2
            If Math.Abs(sl - 594) < 0.1 And Math.Abs(ll - 841) < 0.1 Or (sl.ToString.Contains("594") And ll.ToString.Contains("841")) Then Return 1
            If Math.Abs(sl - 841) < 0.1 And Math.Abs(ll - 1189) < 0.1 Or (sl.ToString.Contains("841") And ll.ToString.Contains("1189")) Then Return 0
            Return -1
        End Function
        ''' <summary>
        ''' 近似查找
        ''' </summary>
        ''' <param name="v"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetApproachTuFu(ByVal v As Double) As String
            ' Reads DWG2PDF.ini from the parent of this assembly's folder and returns the name in
            ' the first field of the line whose field2/field1 ratio is closest to v. It starts
            ' from "A4" with a tolerance of 297/210, about 1.414, and returns "" when the file is
            ' missing. A non-integer size field makes Integer.Parse throw, which GetTuFu turns
            ' into "".
            Dim textLine As String
            Dim strPath As String = Assembly.GetExecutingAssembly.Location
            strPath = Path.GetDirectoryName(strPath)
            '修改成第二种方法
            If strPath.Substring(strPath.Length - 1, 1) = "\" Then
                strPath = strPath.Substring(0, strPath.Length - 1)
            End If
            strPath = strPath.Substring(0, strPath.LastIndexOf(Path.DirectorySeparatorChar)) & Path.DirectorySeparatorChar & "DWG2PDF.ini" '取到上一层目录
            If Not File.Exists(strPath) Then Return ""
            Dim LastZhi As String = "A4"
            Using sr As StreamReader = New StreamReader(strPath)
                Dim minDiff As Double
                minDiff = 297 / 210
                While Not sr.EndOfStream
                    textLine = sr.ReadLine.Trim
                    If textLine.Length >= 2 Then
                        ' Lines starting with "//" are comments in the ini file.
                        If textLine.Substring(0, 2) = "//" Then Continue While
                        Dim DaXiao() As String = textLine.Split(","c)
                        If DaXiao.Length >= 3 Then
                            '使用最小查找
                            If Math.Abs(v - Integer.Parse(DaXiao(2)) / Integer.Parse(DaXiao(1))) < minDiff Then
                                LastZhi = DaXiao(0)
                                minDiff = Math.Abs(v - Integer.Parse(DaXiao(2)) / Integer.Parse(DaXiao(1)))

                            End If
                        End If

                    End If
                End While
            End Using
            Return LastZhi
        End Function

        ''' <summary>
        ''' 判断两个矩形是否相离
        ''' </summary>
        ''' <param name="env1"></param>
        ''' <param name="env2"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function IsDisjoint(ByVal env1 As Envelope, ByVal env2 As Envelope) As Boolean
            ' Rectangles that touch or overlap are 0 apart, so they count as disjoint only when
            ' the gap exceeds AutoCAD's global point tolerance.
            Return env1.Distance(env2) > Tolerance.Global.EqualPoint
        End Function
        Private Function IsDisjoint(ByVal ext1 As Extents3d, ByVal ext2 As Extents3d) As Boolean
            ' Projects both extents onto the XY plane before comparing them.
            Return IsDisjoint(ToEnvelope(ext1), ToEnvelope(ext2))
        End Function

        '坐标转换
        Private Function ToCoordinate(ByVal pt As Point3d) As Coordinate
            Return New Coordinate(pt.X, pt.Y)
        End Function

        '范围转换
        Private Function ToEnvelope(ByVal ext1 As Extents3d) As Envelope
            Return New Envelope(ToCoordinate(ext1.MinPoint), ToCoordinate(ext1.MaxPoint))
        End Function

        Private Function AnyLikeMapBorder(ByVal env1 As GeoAPI.Geometries.IEnvelope, ByVal env2 As GeoAPI.Geometries.IEnvelope) As Boolean
            ' True when either rectangle covers more than 10 square drawing units.
            Return (env1.Area > 10) Or (env2.Area > 10)
        End Function
        ''' <summary>
        ''' 判断两个矩形是否不压盖，只要有一个把对方的中心点盖住就视为压盖
        ''' </summary>
        ''' <param name="env1"></param>
        ''' <param name="env2"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>

        Private Function OuterTouches(ByVal env1 As GeoAPI.Geometries.IEnvelope, ByVal env2 As GeoAPI.Geometries.IEnvelope) As Boolean
            ' For example, for (0,0)-(10,10) and (8,8)-(30,30), the second rectangle's centre
            ' (19,19) lies outside the first, but the first rectangle's centre (5,5) also lies
            ' outside the second, so the result is True.
            If env1.Contains(env2.Centre) Or env2.Contains(env1.Centre) Then Return False
            Return True
        End Function

        '判断两个双精度是否相等
        Private Function AlmostEqual(ByVal d1 As Double, ByVal d2 As Double) As Boolean
            ' Uses AutoCAD's global point tolerance instead of a fixed epsilon.
            Return Math.Abs(d1 - d2) < Tolerance.Global.EqualPoint
        End Function

        ''' <summary>
        ''' Hands the assembly folder, the version file name, the updater executable and the prompt
        ''' text to CheckVersionFunc.CheckVersionForUpdate. GetRightFlag calls it only on the first
        ''' run of each instance.
        ''' </summary>
        Private Sub CheckForUpdate()
            Dim strPath As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly.Location)
            Dim VerConfigFile As String = "BRAVETIXVersion.xml"
            Dim ExeName As String = "\BRAVETIXAutoUpdate.exe"
            Dim sCaption As String = "更新"
            Dim sMsg As String = "当前程序已经有新版本，更新前请将当前窗口中的文件进行保存。" _
                                & "点击确定进行更新？"
            CheckVersionFunc.CheckVersionForUpdate(strPath, VerConfigFile, ExeName, sCaption, sMsg)

        End Sub

        '测试将多幅图分图程序
        Public Sub tt33()
            ' Runs the same per-drawing loop as ExecuteConvert, but it does not clear the output
            ' folder or change system variables, always replaces fonts, zooms to extents, and
            ' reports the counts in message boxes. It carries no CommandMethod attribute.
            Dim oEditor As Editor = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor
            Dim BRAVETIXForm As New BRAVETIX_FrmAds()

            If Not InitForm(BRAVETIXForm) Then
                Exit Sub
            End If
            Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(BRAVETIXForm)

            If BRAVETIXForm.CanGo Then
                BRAVETIXForm.CanGo = False

                MsgBox(PrintOptionsData.DwgList.Count)
                If PrintOptionsData.DwgList.Count > 0 Then
                    For Each Dwgp As DwgPrintdata In PrintOptionsData.DwgList
                        Dim DwgDoc As Document = Nothing
                        Try
                            MsgBox(1)
                            DwgDoc = Application.DocumentManager.Open(Dwgp.dwgFile, True)
                            ReplaceNotExistsStyleFile(CType(DwgDoc.AcadDocument, AcadDocument))
                            DwgDoc.AcadDocument.Application.ZoomExtents()
                            '执行打印
                            PrintOneDwg(Dwgp.PrintLayout)
                            DwgDoc.CloseAndDiscard()

                        Catch ex As System.Exception
                            If DwgDoc IsNot Nothing Then DwgDoc.CloseAndDiscard()
                        End Try
                    Next
                    MsgBox(PrintOptionsData.OutPdfCount)
                End If

            End If


        End Sub

        ''' <summary>
        ''' 打印一张图纸中的当前空间
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub PrintOneLayout()
            ' Each space starts from an empty rectangle list, so sheets from the previous space or
            ' drawing are never plotted again.
            topLevelExtents.Clear()
            Dim db As Database = HostApplicationServices.WorkingDatabase
            Dim trans As Autodesk.AutoCAD.DatabaseServices.TransactionManager = db.TransactionManager
            ' The transaction is disposed without a commit; it is used only to read entities.
            Using tr As Transaction = trans.StartTransaction
                '执行分图函数

                Dim acad As AcadApplication = Application.AcadApplication
                Dim thisDrawing As AcadDocument = acad.ActiveDocument
                Dim btb As BlockTable = DirectCast(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                Dim cmdActiLayout As AcadLayout
                cmdActiLayout = thisDrawing.ActiveLayout
                ' Converts the COM object id of the active layout's block into a managed ObjectId.
                ' In model space this is the model-space record.
                Dim ObjID As ObjectId = New ObjectId(cmdActiLayout.Block.ObjectID)
                '按空间分图
                If PrintOptionsData.AutoSeparate Then
                    SeparateOneSpace(ObjID, tr)
                Else
                    ' With automatic separation turned off, the list stays empty, so the drawing
                    ' extents below become the single sheet.
                    topLevelExtents.Clear()
                End If

                If topLevelExtents.Count <= 0 Then
                    ' Fallback: the EXTMIN/EXTMAX extents are plotted as one sheet, but only when
                    ' their area exceeds 0.0000001, so an empty drawing produces no PDF.
                    Dim extLimit As Envelope = CType(GetLimits(), GisSharpBlog.NetTopologySuite.Geometries.Envelope)
                    If extLimit.Area > 0.0000001 Then topLevelExtents.Add(extLimit)
                End If
                Dim onetopenvelope As IEnvelope
                Dim onetufu As String
                For Each onetopenvelope In topLevelExtents
                    If PrintOptionsData.AppointTuFu = "自动判断图幅" Then
                        ' The paper name comes from the rectangle's size only when the user chose
                        ' automatic detection; otherwise the chosen size applies to every sheet.
                        onetufu = GetTuFu(onetopenvelope)
                    Else
                        onetufu = PrintOptionsData.AppointTuFu
                    End If
                    ' Only a plot that PlotToDevice reports as successful leads to a file move.
                    If ComPlotLayout(thisDrawing, PrintOptionsData.PlotConfigName, onetufu, onetopenvelope) Then
                        '计算成功执行输出
                        '将文件名字进行一个重命名
                        Dim dwgFullName As String = thisDrawing.FullName
                        ' A blank FullName is replaced with the base name stored by
                        ' ExecuteConvert; Path.GetFileNameWithoutExtension in MovePlotPdfFile
                        ' keeps that name unchanged.
                        If String.IsNullOrEmpty(dwgFullName.Trim) Then
                            dwgFullName = PrintOptionsData.CurrentDwgFile
                        End If
                        ' MovePlotPdfFile counts the PDF it moves.
                        MovePlotPdfFile(dwgFullName, PrintOptionsData.AutoSaveDir, onetufu)
                    End If
                Next


            End Using
        End Sub
        '获取图纸界线到模型
        Public Function GetLimits() As IEnvelope
            ' Reads the drawing extents of the active document through EXTMIN and EXTMAX, whose
            ' variant arrays hold X at index 0 and Y at index 1.
            Dim acad As AcadApplication = Application.AcadApplication
            Dim thisDrawing As AcadDocument = acad.ActiveDocument
            Dim ExtMin As Object = thisDrawing.GetVariable("extmin")
            Dim ExtMax As Object = thisDrawing.GetVariable("extmax")

            ' This Envelope constructor takes its arguments in the order x1, x2, y1, y2.
            Return New Envelope(ExtMin(0), ExtMax(0), ExtMin(1), ExtMax(1))
        End Function

        ''' <summary>
        ''' Plots model space once when PrintLayout is False. Otherwise it activates every layout
        ''' except "Model", in the order of the Layouts collection, and plots each one.
        ''' </summary>
        Public Sub PrintOneDwg(ByVal PrintLayout As Boolean)
            Dim acad As AcadApplication = Application.AcadApplication
            Dim thisDrawing As AcadDocument = acad.ActiveDocument
            LocalMediaNames.Clear()    '清空当前的缓存
            If PrintLayout = False Then
                thisDrawing.ActiveSpace = AcActiveSpace.acModelSpace
                PrintOneLayout()

            Else
                Dim onetLayout As AcadLayout
                For Each onetLayout In thisDrawing.Layouts
                    If onetLayout.Name = "Model" Then Continue For
                    thisDrawing.ActiveLayout = onetLayout
                    PrintOneLayout()
                Next

            End If
        End Sub

        ''' <summary>
        ''' 
        ''' </summary>
        ''' <param name="ThisDrawing"></param>
        ''' <param name="PlotName">打印机名称</param>
        ''' <param name="TuFu">图幅</param>
        ''' <param name="rect">范围矩形</param>
        ''' <returns></returns>
        ''' <remarks>注意横版的还是竖版的</remarks>
        Public Function ComPlotLayout(ByVal ThisDrawing As AcadDocument, _
                                  ByVal PlotName As String, _
                                  ByVal TuFu As String, _
                                  ByVal rect As IEnvelope) As Boolean
            ' Configures the active layout to plot the window rect on device PlotName with the
            ' paper named TuFu, scaled to fit and centred, and returns the result of PlotToDevice.
            ' A paper name that the device lacks throws, and the per-drawing handler in
            ' ExecuteConvert catches it.
            Try
                Dim ext1 As Double()
                Dim ext2 As Double()

                ext1 = New Double() {rect.MinX, rect.MinY}
                ext2 = New Double() {rect.MaxX, rect.MaxY}

                ' PSTYLEMODE 0 means named plot style tables (.stb); any other value means
                ' colour-dependent ones (.ctb). The form lists the names without extensions.
                Dim StbCtb As Integer = ThisDrawing.GetVariable("PSTYLEMODE")
                Dim StbCtbStr As String
                If StbCtb = 0 Then
                    StbCtbStr = ".stb"
                Else
                    StbCtbStr = ".ctb"
                End If

                With ThisDrawing
                    .ActiveLayout.ConfigName = PlotName
                    ' The device information must be refreshed after ConfigName changes, so that
                    ' the media names read below belong to the new device.
                    .ActiveLayout.RefreshPlotDeviceInfo()
                    .ActiveLayout.PaperUnits = AcPlotPaperUnits.acMillimeters
                    ' The window corners are given in drawing coordinates of the rectangle found
                    ' for this sheet.
                    .ActiveLayout.SetWindowToPlot(ext1, ext2)
                    .ActiveLayout.PlotType = AcPlotType.acWindow
                    ' Windows wider than tall, including squares, plot rotated 90 degrees; taller
                    ' ones plot unrotated.
                    If rect.Width >= rect.Height Then
                        .ActiveLayout.PlotRotation = AcPlotRotation.ac90degrees
                    Else '如果宽小于高
                        .ActiveLayout.PlotRotation = AcPlotRotation.ac0degrees
                    End If
                    .ActiveLayout.PlotWithPlotStyles = True
                    .ActiveLayout.UseStandardScale = True
                    ' Scale to fit means the drawing units never need to match the paper's
                    ' millimetres.
                    .ActiveLayout.StandardScale = AcPlotScale.acScaleToFit
                    .ActiveLayout.CenterPlot = True
                    .ActiveLayout.StyleSheet = PrintOptionsData.PrintStyleTable + StbCtbStr

                    ' Rebuilt on every plot, because the device can differ from the previous one.
                    LocalMediaNames.Clear()
                    Dim CanonicalMediaNames1 As Object = .ActiveLayout.GetCanonicalMediaNames
                    Dim LocalMediaName As String
                    If Not CanonicalMediaNames1 Is Nothing Then
                        If IsArray(CanonicalMediaNames1) Then
                            '先获取Layout的所有Name
                            Dim n As Integer
                            For n = 0 To UBound(CanonicalMediaNames1)
                                LocalMediaName = .ActiveLayout.GetLocaleMediaName(CanonicalMediaNames1(n)).ToString.ToUpper
                                If Not LocalMediaName.Trim = "" And Not CanonicalMediaNames1(n).ToString.Trim = "" Then
                                    ' Two canonical names with the same local name make Add throw,
                                    ' and the drawing's plotting stops with that error.
                                    LocalMediaNames.Add(LocalMediaName.Trim, CanonicalMediaNames1(n).trim)
                                End If

                            Next
                        End If
                    End If
                    If PrintOptionsData.AppointTuFu = "自动判断图幅" Then
                        ' The key is the GetTuFu result, upper-cased and trimmed, so the device
                        ' must offer a paper whose local name is, for example, exactly "A3". An
                        ' empty or unknown name raises a lookup error.
                        .ActiveLayout.CanonicalMediaName = LocalMediaNames.Item(TuFu.Trim.ToUpper)
                    Else
                        ' The user's chosen size is used as the key without upper-casing or
                        ' trimming.
                        .ActiveLayout.CanonicalMediaName = LocalMediaNames.Item(PrintOptionsData.AppointTuFu)
                    End If

                    ' No device argument is passed, so the ConfigName set above is used.
                    Return .Plot.PlotToDevice()
                End With
            Catch ex As Autodesk.AutoCAD.Runtime.Exception
                Throw ex

            End Try
        End Function
        '移动一个PDF文件到新的位置
        ''' <summary>
        ''' 
        ''' </summary>
        ''' <param name="dwgName"></param>
        ''' <param name="SavePath"></param>
        ''' <param name="tufu"></param>
        ''' <remarks></remarks>
        Public Sub MovePlotPdfFile(ByVal dwgName As String, ByVal SavePath As String, ByVal tufu As String)
            ' Takes the PDF the printer just wrote and moves it to SavePath under the drawing's
            ' base name, optionally adding the paper name, the drawing's parent folder name, and a
            ' counter when the name is taken. For example, "plan.dwg" with A3 added at the end
            ' gives "plan-A3.pdf".
            Dim PdfFilename As String = GetPDFFileName()
            Dim dwgname2 As String = Path.GetFileNameWithoutExtension(dwgName)
            If PrintOptionsData.IsAddTuFu Then
                If PrintOptionsData.AddTuFuInLast Then
                    dwgname2 &= "-" & tufu
                Else
                    dwgname2 = tufu & "-" & dwgname2
                End If
            End If
            Dim TargetPath As String = SavePath.Trim
            If TargetPath.Substring(TargetPath.Length - 1, 1) <> "\" Then TargetPath &= "\"
            If PrintOptionsData.IsKeepDirectory Then
                ' Keeps only the name of the drawing's immediate folder. For example,
                ' "...\site\plan.dwg" is saved under SavePath\site\, and that folder is created on
                ' first use.
                Dim dirkeep As String = Directory.GetParent(dwgName).Name
                TargetPath &= dirkeep
                If Not Directory.Exists(TargetPath) Then Directory.CreateDirectory(TargetPath)
                TargetPath &= "\"
            End If
            dwgname2 = TargetPath & dwgname2
            '每次都判断下存不存在
            Dim NumKeep As Integer = 1
            ' Finds a free name: if "plan.pdf" exists, "plan(1)" is tried next; if that exists
            ' too, its "(1)" is replaced by "(2)" instead of a second suffix being appended. A
            ' base name that itself ends in "(0)" has that suffix replaced by "(1)".
            While File.Exists(dwgname2 & ".pdf")
                If dwgname2.Length > 3 Then

                    If dwgname2.EndsWith("(" & (NumKeep - 1).ToString & ")") Then
                        dwgname2 = dwgname2.Substring(0, dwgname2.LastIndexOf("(")) & "(" & NumKeep.ToString & ")"
                    Else
                        dwgname2 &= "(" & NumKeep.ToString & ")"
                    End If
                Else
                    dwgname2 &= "(" & NumKeep.ToString & ")"
                End If
                NumKeep += 1
            End While
            '修改文件重命名

            dwgname2 &= ".pdf"
            ' The move is repeated until the source PDF is gone. A failing move is retried for five
            ' seconds at most (the printer may still hold the file), then its error is passed on.
            Dim Tries As Integer = 0
            ' When no PDF was found, PdfFilename is "", so nothing is moved and the count stays
            ' the same.
            While File.Exists(PdfFilename)
                Try
                    File.Move(PdfFilename, dwgname2)
                    PrintOptionsData.OutPdfCount += 1
                Catch ex As System.Exception
                    Tries += 1
                    If Tries >= 50 Then Throw
                    Threading.Thread.Sleep(100)
                End Try
            End While

        End Sub

        ''' <summary>
        ''' Runs the whole batch: it empties the printer's output folder, switches off proxy notices
        ''' and background plotting, plots every listed drawing, restores both variables, and
        ''' reports the number of PDFs moved. A failure in one drawing is shown, that drawing is
        ''' closed, and the loop goes on.
        ''' </summary>
        Private Sub ExecuteConvert(ByVal isReplaceShx As Boolean)
            Try
                '确认转换目录是否存在
                Dim Files2 As String() = Directory.GetFiles(PrintOptionsData.PrintOutPdf, "*.pdf")
                If Files2.Length > 0 Then
                    If MsgBox(PrintOptionsData.PrintOutPdf & " 下的PDF文件将被全部删除，是否继续？", MsgBoxStyle.YesNo, "警告") = MsgBoxResult.Yes Then
                        Try
                            For Each Onefile As String In Files2
                                File.Delete(Onefile)
                            Next
                        Catch ex As System.Exception
                            Application.ShowAlertDialog("无法删除文件！")
                            Exit Sub
                        End Try
                    Else
                        Exit Sub
                    End If
                End If
                ' Both values are saved so that they can be restored after the loop. PROXYNOTICE 0
                ' suppresses proxy notices, and BACKGROUNDPLOT 0 makes plotting finish in the
                ' foreground before the PDF is looked for.
                Dim TempProxyNotice As Object = Application.GetSystemVariable("PROXYNOTICE")
                Application.SetSystemVariable("PROXYNOTICE", 0)
                Dim TempBackgroundPlot As Object = Application.GetSystemVariable("BACKGROUNDPLOT")
                Application.SetSystemVariable("BACKGROUNDPLOT", 0)
                '执行打印函数
                If PrintOptionsData.DwgList.Count > 0 Then
                    For Each Dwgdata As DwgPrintdata In PrintOptionsData.DwgList
                        Dim DwgDoc As Document = Nothing
                        Try
                            ' Drawings open read-only and are closed with CloseAndDiscard, also when
                            ' they fail, so font substitutions and plot settings made here never
                            ' reach the source file.
                            DwgDoc = Application.DocumentManager.Open(Dwgdata.dwgFile, True)
                            ' Stored for PrintOneLayout, which uses it when the document's
                            ' FullName is blank.
                            PrintOptionsData.CurrentDwgFile = Path.GetFileNameWithoutExtension(Dwgdata.dwgFile)
                            If isReplaceShx Then
                                ReplaceNotExistsStyleFile(CType(DwgDoc.AcadDocument, AcadDocument))
                            End If
                            '执行打印
                            PrintOneDwg(Dwgdata.PrintLayout)
                            DwgDoc.CloseAndDiscard()
                        Catch ex As System.Exception
                            ' The error is shown and the loop moves on to the next drawing once
                            ' this one is closed.
                            MsgBox(ex.Message)
                            If DwgDoc IsNot Nothing Then DwgDoc.CloseAndDiscard()
                        End Try

                    Next

                End If


                Application.SetSystemVariable("PROXYNOTICE", TempProxyNotice)
                Application.SetSystemVariable("BACKGROUNDPLOT", TempBackgroundPlot)

                ' The dialog shows how many PDFs MovePlotPdfFile has moved.
                Dim form As New Form2(PrintOptionsData.OutPdfCount.ToString())
                form.ShowDialog()
            Catch ex As System.Exception
                Application.ShowAlertDialog("转换图纸失败：" & ex.Message)
            End Try

        End Sub

    End Class

End Namespace
