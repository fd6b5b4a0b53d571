' Stand-in for ESRI.ArcGIS.DataSourcesFile: a shapefile workspace is the folder at the mapped path.
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.DataSourcesFile

    Public Class ShapefileWorkspaceFactory
        Implements IWorkspaceFactory

        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Return New Workspace(MapPath(fileName))
        End Function
    End Class
End Namespace
