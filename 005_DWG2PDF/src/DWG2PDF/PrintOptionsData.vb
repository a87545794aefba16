' Holds print settings as Shared properties, so every caller in the process reads and writes one
' common set of values rather than per-instance copies. Most properties are plain get/set wrappers
' over a private Shared field and start at the type default: Nothing for strings and lists, False
' for flags. DwgList carries DwgPrintdata records, each a drawing path plus a layout flag.
' GetCadVer reads the first bytes of a drawing file and turns four of them into an integer. Any
' read or parse failure becomes a fixed return value rather than an exception.
Imports AppRole
Imports System
Imports System.IO
Imports System.Collections.Generic
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports System.Windows.Forms

Namespace DWG2PDF
    Class PrintOptionsData
        Private    Shared _currentDwgFile As  String 
        Public    Shared Property CurrentDwgFile() As String
            Get
                Return _currentDwgFile
            End Get
            Set(ByVal value As String)
                _currentDwgFile = value
            End Set
        End Property
        ''' <summary>
        ''' Its setter discards the incoming value, so RightNum reads 0 unless _rightNum is assigned
        ''' inside this class.
        ''' </summary>
        Private Shared _rightNum As Integer = 0
        Public    Shared Property RightNum() As Integer
            Get
                Return _rightNum
            End Get
            Set(ByVal value As Integer)
                Return
            End Set
        End Property

        Private    Shared _autoSaveDir As  String 
        Public    Shared Property AutoSaveDir() As String
            Get
                Return _autoSaveDir
            End Get
            Set(ByVal value As String)
                _autoSaveDir = value
            End Set
        End Property
        ''' <summary>
        ''' This starts as Nothing, so readers must check it before iterating until some caller
        ''' assigns a list.
        ''' </summary>
        Private Shared _dwgList As List(Of DwgPrintdata) = Nothing
        Public Shared Property DwgList() As List(Of DwgPrintdata)
            Get
                Return _dwgList
            End Get
            Set(ByVal value As List(Of DwgPrintdata))
                _dwgList = value
            End Set
        End Property

        Private    Shared _plotConfigName As  String 
        Public    Shared Property PlotConfigName() As String
            Get
                Return _plotConfigName
            End Get
            Set(ByVal value As String)
                _plotConfigName = value
            End Set
        End Property

        Private    Shared _AutoSeparate As  Boolean 
        Public    Shared Property AutoSeparate() As Boolean
            Get
                Return _AutoSeparate
            End Get
            Set(ByVal value As Boolean)
                _AutoSeparate = value
            End Set
        End Property
        Private    Shared _IsAddTuFu As  Boolean 
        Public    Shared Property IsAddTuFu() As Boolean
            Get
                Return _IsAddTuFu
            End Get
            Set(ByVal value As Boolean)
                _IsAddTuFu = value
            End Set
        End Property
        Private    Shared _addTuFuInLast As  Boolean 
        Public    Shared Property AddTuFuInLast() As Boolean
            Get
                Return _addTuFuInLast
            End Get
            Set(ByVal value As Boolean)
                _addTuFuInLast = value
            End Set
        End Property
        Private    Shared _IsKeepDirectory As  Boolean 
        Public    Shared Property IsKeepDirectory() As Boolean
            Get
                Return _IsKeepDirectory
            End Get
            Set(ByVal value As Boolean)
                _IsKeepDirectory = value
            End Set
        End Property
        Private    Shared _appointTuFu As  String 
        Public    Shared Property AppointTuFu() As String
            Get
                Return _appointTuFu
            End Get
            Set(ByVal value As String)
                _appointTuFu = value
            End Set
        End Property
        Private    Shared _PrintStyleTable As  String 
        Public    Shared Property PrintStyleTable() As String
            Get
                Return _PrintStyleTable
            End Get
            Set(ByVal value As String)
                _PrintStyleTable = value
            End Set
        End Property

        ''' <summary>
        ''' This is a public field with no accessor and starts at 0.
        ''' </summary>
        Public Shared OutPdfCount As Integer
        Public Shared Property PrintOutPdf As String
        Public Shared Property Pid As String
        '判断图纸的版本
        Public Shared Function GetCadVer(ByVal filepath As String) As Integer
            ' Bytes(6) allocates seven elements, indices 0 to 6; only the first six are filled,
            ' and index 6 is never read.
            Dim bytes(6) As Byte
            Dim str As String = ""
            Try
                ' Using closes the read-only stream before parsing, so the file handle is released
                ' even if the conversion below throws.
                Using fs As New FileStream(filepath, FileMode.Open, FileAccess.Read)
                    ' Read can return fewer than six bytes for a short file; unfilled elements
                    ' stay 0, and a zero byte becomes a non-digit character that makes the parse
                    ' fail.
                    fs.Read(bytes, 0, 6)
                End Using
                ' Each of bytes 2 to 5 becomes one character and they are concatenated; for
                ' example, bytes for '1','0','2','4' give "1024", which parses to 1024.
                str = Convert.ToChar(bytes(2)).ToString() & Convert.ToChar(bytes(3)).ToString() & Convert.ToChar(bytes(4)).ToString() & Convert.ToChar(bytes(5)).ToString()
                Return Convert.ToInt32(str)
            Catch ex As Exception
                ' Any failure (missing or locked file, short read, non-digit characters) returns
                ' 999999 instead of an exception, so callers compare against this value rather
                ' than catching.
                Return 999999
            End Try

        End Function

    End Class
End Namespace
