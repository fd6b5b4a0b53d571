' Stand-in for ESRI.ArcGIS.Framework, ArcMap's application interfaces (ArcMap is not rebuilt).
Namespace ESRI.ArcGIS.Framework

    Public Interface IApplication
        ReadOnly Property Document As Object
        Property CurrentTool As Object
    End Interface

    Public Interface IDockableWindowManager
    End Interface
End Namespace
