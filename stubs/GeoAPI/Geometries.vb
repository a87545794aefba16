' Stands in for the GeoAPI library (GeoAPI.Geometries: IEnvelope, ICoordinate) and for
' GisSharpBlog.NetTopologySuite.Geometries (Envelope, Coordinate), with only the members the plug-in
' calls. The envelope work is handed to NetTopologySuite 2.x.
Imports GeoAPI.Geometries
Imports NTS = NetTopologySuite.Geometries

Namespace GeoAPI.Geometries
    Public Interface ICoordinate
        ReadOnly Property X As Double
        ReadOnly Property Y As Double
    End Interface

    Public Interface IEnvelope
        ReadOnly Property MinX As Double
        ReadOnly Property MaxX As Double
        ReadOnly Property MinY As Double
        ReadOnly Property MaxY As Double
        ReadOnly Property Width As Double
        ReadOnly Property Height As Double
        ReadOnly Property Area As Double
        ReadOnly Property IsNull As Boolean
        ReadOnly Property Centre As ICoordinate
        Function Contains(other As IEnvelope) As Boolean
        Function Contains(p As ICoordinate) As Boolean
        Function Intersection(other As IEnvelope) As IEnvelope
        Function Union(other As IEnvelope) As IEnvelope
    End Interface
End Namespace

Namespace GisSharpBlog.NetTopologySuite.Geometries
    Public Class Coordinate
        Implements ICoordinate
        Private ReadOnly cx, cy As Double

        Public Sub New(x As Double, y As Double)
            cx = x
            cy = y
        End Sub

        Public ReadOnly Property X As Double Implements ICoordinate.X
            Get
                Return cx
            End Get
        End Property

        Public ReadOnly Property Y As Double Implements ICoordinate.Y
            Get
                Return cy
            End Get
        End Property
    End Class

    ''' <summary>An axis-parallel rectangle; a null envelope is empty (e.g. the intersection of two apart).</summary>
    Public Class Envelope
        Implements IEnvelope
        Private ReadOnly e As NTS.Envelope

        Private Sub New(env As NTS.Envelope)
            e = env
        End Sub

        Public Sub New(c1 As ICoordinate, c2 As ICoordinate)
            Me.New(c1.X, c2.X, c1.Y, c2.Y)
        End Sub

        Public Sub New(x1 As Double, x2 As Double, y1 As Double, y2 As Double)
            Me.New(New NTS.Envelope(x1, x2, y1, y2))
        End Sub

        ''' <summary>
        ''' Other is cast to this stub's own Envelope, so Contains, Intersection and Union throw an
        ''' InvalidCastException for any other IEnvelope implementation, unlike the real
        ''' NetTopologySuite Envelope, which accepts any IEnvelope.
        ''' </summary>
        Private Shared Function Nts(other As IEnvelope) As NTS.Envelope
            Return DirectCast(other, Envelope).e
        End Function

        Public ReadOnly Property MinX As Double Implements IEnvelope.MinX
            Get
                Return e.MinX
            End Get
        End Property

        Public ReadOnly Property MaxX As Double Implements IEnvelope.MaxX
            Get
                Return e.MaxX
            End Get
        End Property

        Public ReadOnly Property MinY As Double Implements IEnvelope.MinY
            Get
                Return e.MinY
            End Get
        End Property

        Public ReadOnly Property MaxY As Double Implements IEnvelope.MaxY
            Get
                Return e.MaxY
            End Get
        End Property

        Public ReadOnly Property Width As Double Implements IEnvelope.Width
            Get
                Return e.Width
            End Get
        End Property

        Public ReadOnly Property Height As Double Implements IEnvelope.Height
            Get
                Return e.Height
            End Get
        End Property

        Public ReadOnly Property Area As Double Implements IEnvelope.Area
            Get
                Return e.Area
            End Get
        End Property

        Public ReadOnly Property IsNull As Boolean Implements IEnvelope.IsNull
            Get
                Return e.IsNull
            End Get
        End Property

        ''' <summary>
        ''' For a null envelope, NetTopologySuite 2.x gives a null Centre, so reading its X here
        ''' throws a NullReferenceException, where the real GisSharpBlog Envelope returns null.
        ''' </summary>
        Public ReadOnly Property Centre As ICoordinate Implements IEnvelope.Centre
            Get
                Return New Coordinate(e.Centre.X, e.Centre.Y)
            End Get
        End Property

        Public Function Contains(other As IEnvelope) As Boolean Implements IEnvelope.Contains
            Return e.Contains(Nts(other))
        End Function

        Public Function Contains(p As ICoordinate) As Boolean Implements IEnvelope.Contains
            Return e.Contains(p.X, p.Y)
        End Function

        Public Function Intersection(other As IEnvelope) As IEnvelope Implements IEnvelope.Intersection
            Return New Envelope(e.Intersection(Nts(other)))
        End Function

        Public Function Union(other As IEnvelope) As IEnvelope Implements IEnvelope.Union
            Return New Envelope(e.ExpandedBy(Nts(other)))
        End Function

        Public Function Distance(other As Envelope) As Double
            Return e.Distance(other.e)
        End Function
    End Class
End Namespace
