' Stand-in for ESRI.ArcGIS.esriSystem, ArcObjects' system types.
Namespace ESRI.ArcGIS.esriSystem

    Public Class UID
        Public Property Value As Object
    End Class

    Public Interface IClone
        Function Clone() As IClone
    End Interface
End Namespace
