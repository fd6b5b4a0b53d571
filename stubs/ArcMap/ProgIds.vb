' Stand-ins for the classes that the add-in creates by ProgId: Scripting.FileSystemObject, and
' esriDataSourcesGDB.AccessWorkspaceFactory, the Access personal geodatabase, which can't be had
' here: it takes the .mdb path as a folder that holds one CSV file per table.
Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.DataSourcesFile

Namespace Scripting
    <ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject
        Public Function FileExists(FileSpec As String) As Boolean
            Return File.Exists(MapPath(FileSpec))
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataSourcesGDB
    <ProgId("esriDataSourcesGDB.AccessWorkspaceFactory")>
    Public Class AccessWorkspaceFactory
        Inherits ShapefileWorkspaceFactory
    End Class
End Namespace
