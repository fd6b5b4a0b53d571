' Stand-in for ESRI.ArcGIS.ArcMapUI, ArcMap's document (ArcMap is not rebuilt): one map in WGS 1984,
' and a page layout; the host switches the active view between them.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.ArcMapUI

    Public Interface IMxApplication
    End Interface

    Public Interface IDocumentEvents_Event
    End Interface

    Public Interface IMxDocument
        Property ActiveView As IActiveView
        Property CurrentLocation As IPoint
        ReadOnly Property FocusMap As IMap
        Sub AddLayer(layer As ILayer)
        Sub UpdateContents()
    End Interface

    Public Class MxDocument
        Implements IMxDocument, IDocumentEvents_Event
        Friend ReadOnly DataView As New Map
        Friend ReadOnly Layout As New PageLayout
        Public Property ActiveView As IActiveView = DataView Implements IMxDocument.ActiveView
        Public Property CurrentLocation As IPoint Implements IMxDocument.CurrentLocation

        Public ReadOnly Property FocusMap As IMap Implements IMxDocument.FocusMap
            Get
                Return DataView
            End Get
        End Property

        ''' <summary>Puts the layer first in the focus map.</summary>
        Public Sub AddLayer(layer As ILayer) Implements IMxDocument.AddLayer
            DataView.Layers.Insert(0, layer)
        End Sub

        Public Sub UpdateContents() Implements IMxDocument.UpdateContents
        End Sub
    End Class
End Namespace
