' Stand-in for ESRI.ArcGIS.Geometry, ArcObjects' geometry: plain in-memory points, polygons and
' envelopes. The host's map is in WGS 1984; no projection to another system is rebuilt.
Imports ESRI.ArcGIS.esriSystem
Imports NetTopologySuite.Geometries

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryType
        esriGeometryPolygon = 4
    End Enum

    Public Interface ISpatialReference
        Sub SetFalseOriginAndUnits(falseX As Double, falseY As Double, xyUnits As Double)
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface ISpatialReferenceFactory
        Function CreateGeographicCoordinateSystem(gcsType As Integer) As IGeographicCoordinateSystem
    End Interface

    Public Class GeographicCoordinateSystem
        Implements IGeographicCoordinateSystem
        Friend ReadOnly FactoryCode As Integer

        Friend Sub New(code As Integer)
            FactoryCode = code
        End Sub

        Public Sub SetFalseOriginAndUnits(falseX As Double, falseY As Double, xyUnits As Double) Implements ISpatialReference.SetFalseOriginAndUnits
            ' The grid only bounds the precision of stored coordinates; nothing here rounds them.
        End Sub
    End Class

    Public Class SpatialReferenceEnvironment
        Implements ISpatialReferenceFactory

        Public Function CreateGeographicCoordinateSystem(gcsType As Integer) As IGeographicCoordinateSystem Implements ISpatialReferenceFactory.CreateGeographicCoordinateSystem
            Return New GeographicCoordinateSystem(gcsType)
        End Function
    End Class

    Public Interface IGeometry
        ReadOnly Property IsEmpty As Boolean
        Sub Project(newReferenceSystem As ISpatialReference)
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X As Double
        Property Y As Double
    End Interface

    Public Interface IPointCollection
        Sub AddPoint(inPoint As IPoint)
    End Interface

    Public Interface IEnvelope
        Property XMin As Double
        Property YMin As Double
        Property XMax As Double
        Property YMax As Double
    End Interface

    Public Class Envelope
        Implements IEnvelope
        Public Property XMin As Double Implements IEnvelope.XMin
        Public Property YMin As Double Implements IEnvelope.YMin
        Public Property XMax As Double Implements IEnvelope.XMax
        Public Property YMax As Double Implements IEnvelope.YMax
    End Class

    Public Class Point
        Implements IPoint, IClone
        Public Property X As Double = Double.NaN Implements IPoint.X
        Public Property Y As Double = Double.NaN Implements IPoint.Y
        Friend SpatialReference As GeographicCoordinateSystem

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return Double.IsNaN(X) OrElse Double.IsNaN(Y)
            End Get
        End Property

        Public Sub Project(newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            Dim target As GeographicCoordinateSystem = newReferenceSystem
            ' A target with the same factory code is taken with the coordinates unchanged. Any
            ' other code throws, and a reference of another class fails the conversion above,
            ' where ArcObjects would convert the point's coordinates into the new system.
            If target.FactoryCode <> SpatialReference.FactoryCode Then Throw New NotSupportedException("Only the map's own coordinate system is known here.")
            SpatialReference = target
        End Sub

        Public Function Clone() As IClone Implements IClone.Clone
            Return New Point With {.X = X, .Y = Y, .SpatialReference = SpatialReference}
        End Function
    End Class

    Public Class Polygon
        Implements IPointCollection, IGeometry
        Friend ReadOnly Points As New List(Of IPoint)

        Public Sub AddPoint(inPoint As IPoint) Implements IPointCollection.AddPoint
            Points.Add(inPoint)
        End Sub

        Public ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
            Get
                Return Points.Count = 0
            End Get
        End Property

        Public Sub Project(newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            Throw New NotSupportedException("Polygons are not projected here.")
        End Sub

        ''' <summary>The polygon for the shapefile writer, its ring closed.</summary>
        Friend Function ToShape() As NetTopologySuite.Geometries.Polygon
            Dim ring = Points.Select(Function(p) New Coordinate(p.X, p.Y)).ToList()
            If Not ring(0).Equals2D(ring.Last()) Then ring.Add(ring(0))
            Return New GeometryFactory().CreatePolygon(ring.ToArray())
        End Function
    End Class
End Namespace
