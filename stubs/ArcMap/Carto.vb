' Stand-in for ESRI.ArcGIS.Carto, ArcObjects' maps and layers: plain in-memory objects; nothing is drawn.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto

    Public Interface IActiveView
        Property Extent As IEnvelope
        Sub Refresh()
        Sub ContentsChanged()
    End Interface

    Public MustInherit Class ActiveView
        Implements IActiveView
        ''' <summary>
        ''' Starts as the whole world in degrees and only stores what is set; in ArcMap setting the
        ''' extent zooms the view, while here nothing is redrawn.
        ''' </summary>
        Public Property Extent As IEnvelope = New Envelope With {.XMin = -180, .YMin = -90, .XMax = 180, .YMax = 90} Implements IActiveView.Extent

        Public Sub Refresh() Implements IActiveView.Refresh
        End Sub

        Public Sub ContentsChanged() Implements IActiveView.ContentsChanged
        End Sub
    End Class

    Public Interface IPageLayout
    End Interface

    Public Class PageLayout
        Inherits ActiveView
        Implements IPageLayout
    End Class

    Public Interface ILayer
        Property Name As String
    End Interface

    Public Interface IMap
        ReadOnly Property SpatialReference As ISpatialReference
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layer(index As Integer) As ILayer
    End Interface

    Public Class Map
        Inherits ActiveView
        Implements IMap
        Friend ReadOnly Layers As New List(Of ILayer)
        ''' <summary>
        ''' This is fixed at factory code 4326 and is read-only here, while ArcObjects' IMap lets a
        ''' caller assign the map's spatial reference.
        ''' </summary>
        Public ReadOnly Property SpatialReference As ISpatialReference = New GeographicCoordinateSystem(4326) Implements IMap.SpatialReference

        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return Layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(index As Integer) As ILayer Implements IMap.Layer
            Get
                Return Layers(index)
            End Get
        End Property
    End Class

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
    End Interface

    Public Interface IGeoFeatureLayer
        Inherits IFeatureLayer
        Property Renderer As IUniqueValueRenderer
    End Interface

    Public Interface ILayerEffects
        Property Transparency As Short
    End Interface

    Public Class FeatureLayer
        Implements IGeoFeatureLayer, ILayerEffects
        Public Property Name As String Implements ILayer.Name
        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
        Public Property Renderer As IUniqueValueRenderer Implements IGeoFeatureLayer.Renderer
        Public Property Transparency As Short Implements ILayerEffects.Transparency
    End Class

    Public Interface IUniqueValueRenderer
        Property FieldCount As Integer
        Property Field(index As Integer) As String
        Sub AddValue(value As String, heading As String, symbol As ISimpleFillSymbol)
        Property Label(uniqueValue As String) As String
    End Interface

    Public Class UniqueValueRenderer
        Implements IUniqueValueRenderer
        Private fields As String() = {}
        Friend ReadOnly Values As New List(Of String)
        Friend ReadOnly Symbols As New Dictionary(Of String, ISimpleFillSymbol)
        Private ReadOnly labels As New Dictionary(Of String, String)

        Public Property FieldCount As Integer Implements IUniqueValueRenderer.FieldCount
            Get
                Return fields.Length
            End Get
            Set(value As Integer)
                ReDim Preserve fields(value - 1)
            End Set
        End Property

        Public Property Field(index As Integer) As String Implements IUniqueValueRenderer.Field
            Get
                Return fields(index)
            End Get
            Set(value As String)
                fields(index) = value
            End Set
        End Property

        Public Sub AddValue(value As String, heading As String, symbol As ISimpleFillSymbol) Implements IUniqueValueRenderer.AddValue
            Values.Add(value)
            Symbols(value) = symbol
            ' The heading is ignored and the label starts as the value itself; ArcObjects files
            ' the value under that heading in the legend.
            labels(value) = value
        End Sub

        Public Property Label(uniqueValue As String) As String Implements IUniqueValueRenderer.Label
            Get
                Return labels(uniqueValue)
            End Get
            Set(text As String)
                labels(uniqueValue) = text
            End Set
        End Property
    End Class

    Public Interface IStandaloneTable
        Property Table As ITable
    End Interface

    Public Class StandaloneTable
        Implements IStandaloneTable
        Public Property Table As ITable Implements IStandaloneTable.Table
    End Class
End Namespace
