' Stand-in for ESRI.ArcGIS.Geodatabase, ArcObjects' data access (a geodatabase is not rebuilt): a
' workspace is a folder; its feature classes are real shapefiles written with
' NetTopologySuite.IO.Esri.Shapefile, and its tables are CSV files (a header row, then the rows).
Imports System.IO
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports Microsoft.VisualBasic.FileIO
Imports NetTopologySuite.Features
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriFieldType
        esriFieldTypeInteger = 1
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 1
    End Enum

    Public Interface IGeometryDef
    End Interface

    Public Interface IGeometryDefEdit
        Property GeometryType As esriGeometryType
        Property HasM As Boolean
        Property HasZ As Boolean
        Property SpatialReference As ISpatialReference
    End Interface

    Public Class GeometryDef
        Implements IGeometryDef, IGeometryDefEdit
        Public Property GeometryType As esriGeometryType Implements IGeometryDefEdit.GeometryType
        Public Property HasM As Boolean Implements IGeometryDefEdit.HasM
        Public Property HasZ As Boolean Implements IGeometryDefEdit.HasZ
        Public Property SpatialReference As ISpatialReference Implements IGeometryDefEdit.SpatialReference
    End Class

    Public Interface IFieldEdit
        Property Name As String
        Property AliasName As String
        Property Type As esriFieldType
        Property GeometryDef As IGeometryDef
    End Interface

    Public Class Field
        Implements IFieldEdit
        Public Property Name As String Implements IFieldEdit.Name
        Public Property AliasName As String Implements IFieldEdit.AliasName
        Public Property Type As esriFieldType Implements IFieldEdit.Type
        Public Property GeometryDef As IGeometryDef Implements IFieldEdit.GeometryDef
    End Class

    Public Interface IFields
    End Interface

    Public Interface IFieldsEdit
        Inherits IFields
        WriteOnly Property FieldCount As Integer
        WriteOnly Property Field(index As Integer) As IFieldEdit
    End Interface

    Public Class Fields
        Implements IFieldsEdit
        Friend Items As IFieldEdit() = {}

        Public WriteOnly Property FieldCount As Integer Implements IFieldsEdit.FieldCount
            Set(value As Integer)
                ReDim Preserve Items(value - 1)
            End Set
        End Property

        Public WriteOnly Property Field(index As Integer) As IFieldEdit Implements IFieldsEdit.Field
            Set(value As IFieldEdit)
                Items(index) = value
            End Set
        End Property
    End Class

    Public Interface IRow
        ReadOnly Property Value(index As Integer) As Object
    End Interface

    Public Interface IFeature
        Property Shape As IGeometry
        Property Value(index As Integer) As Object
        Sub Store()
    End Interface

    Public Interface ICursor
        Function NextRow() As IRow
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
    End Interface

    Public Interface ITable
        Function Search(queryFilter As Object, recycling As Boolean) As ICursor
    End Interface

    Public Interface IFeatureClass
        Function CreateFeature() As IFeature
        Function Search(queryFilter As Object, recycling As Boolean) As IFeatureCursor
        Function FindField(name As String) As Integer
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property Extent As IEnvelope
    End Interface

    Public Interface IDataset
    End Interface

    Public Interface IObjectClassDescription
    End Interface

    Public Interface IWorkspace
    End Interface

    Public Interface IWorkspaceFactory
        Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace
    End Interface

    Public Interface IFeatureWorkspace
        Function CreateFeatureClass(name As String, fields As IFields, CLSID As UID, EXTCLSID As UID, featureType As esriFeatureType, shapeFieldName As String, configKeyword As String) As IFeatureClass
        Function OpenTable(name As String) As ITable
    End Interface

    ''' <summary>A folder: shapefiles for feature classes, name.csv for the table name.</summary>
    Friend Class Workspace
        Implements IWorkspace, IFeatureWorkspace
        Private ReadOnly folder As String

        Friend Sub New(folder As String)
            Me.folder = folder
        End Sub

        Public Function CreateFeatureClass(name As String, fields As IFields, CLSID As UID, EXTCLSID As UID, featureType As esriFeatureType, shapeFieldName As String, configKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            ' The class IDs, feature type, shape field name and keyword are ignored here, unlike
            ' ArcObjects, which uses them to build the class.
            Return New FeatureClass(Path.Combine(folder, name), DirectCast(fields, Fields).Items)
        End Function

        Public Function OpenTable(name As String) As ITable Implements IFeatureWorkspace.OpenTable
            Return New Table(Path.Combine(folder, name & ".csv"))
        End Function
    End Class

    Friend Class Table
        Implements ITable
        Private ReadOnly file As String

        Friend Sub New(file As String)
            Me.file = file
        End Sub

        Public Function Search(queryFilter As Object, recycling As Boolean) As ICursor Implements ITable.Search
            Dim rows As New List(Of Row)
            Using parser As New TextFieldParser(file) With {.TextFieldType = FieldType.Delimited, .Delimiters = {","}}
                ' The filter and recycling flag are ignored, so every row comes back. Each value
                ' is the CSV text, a String, where ArcObjects returns a value typed by its field.
                parser.ReadFields()
                Do Until parser.EndOfData
                    rows.Add(New Row With {.Values = parser.ReadFields()})
                Loop
            End Using
            Return New Cursor(rows)
        End Function
    End Class

    Friend Class Row
        Implements IRow
        Friend Values As String()

        Public ReadOnly Property Value(index As Integer) As Object Implements IRow.Value
            Get
                Return Values(index)
            End Get
        End Property
    End Class

    Friend Class Cursor
        Implements ICursor, IFeatureCursor
        Private ReadOnly items As IEnumerator

        Friend Sub New(items As IEnumerable)
            Me.items = items.GetEnumerator()
        End Sub

        Public Function NextRow() As IRow Implements ICursor.NextRow
            Return If(items.MoveNext(), items.Current, Nothing)
        End Function

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            Return If(items.MoveNext(), items.Current, Nothing)
        End Function
    End Class

    ''' <summary>A shapefile: FID first, then the given fields; each Store writes every stored feature.</summary>
    Friend Class FeatureClass
        Implements IFeatureClass, IGeoDataset
        Private ReadOnly file As String
        Friend ReadOnly Fields As New List(Of IFieldEdit) From {New Field With {.Name = "FID", .Type = esriFieldType.esriFieldTypeOID}}
        Friend ReadOnly Features As New List(Of IFeature)

        Friend Sub New(file As String, fields As IEnumerable(Of IFieldEdit))
            Me.file = file
            Me.Fields.AddRange(fields)
            Write()
        End Sub

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Return New Feature(Me)
        End Function

        Public Function Search(queryFilter As Object, recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return New Cursor(Features.ToList())
        End Function

        Public Function FindField(name As String) As Integer Implements IFeatureClass.FindField
            Return Fields.FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim points = Features.SelectMany(Function(f) DirectCast(f.Shape, Polygon).Points)
                Return New Envelope With {.XMin = points.Min(Function(p) p.X), .YMin = points.Min(Function(p) p.Y),
                                          .XMax = points.Max(Function(p) p.X), .YMax = points.Max(Function(p) p.Y)}
            End Get
        End Property

        Friend Sub Store(feature As IFeature)
            If Not Features.Contains(feature) Then Features.Add(feature)
            ' Each Store rewrites the whole shapefile from every stored feature, where ArcObjects
            ' writes just the one row. Storing a feature again adds no copy; the rewrite uses its
            ' current values.
            Write()
        End Sub

        Private Sub Write()
            ' Only Integer fields become attributes, where ArcObjects keeps every field. The FID
            ' and geometry fields and any others are not written, and the record order stands for
            ' the FID. With fields FID, Shape and PM, columns is {2}, and a PM never set is
            ' written as 0 by CInt.
            Dim columns = Enumerable.Range(0, Fields.Count).Where(Function(i) Fields(i).Type = esriFieldType.esriFieldTypeInteger).ToList()
            Dim options As New ShapefileWriterOptions(ShapeType.Polygon)
            columns.ForEach(Sub(i) options.AddField(Fields(i).Name, GetType(Integer)))
            Using writer = Shapefile.OpenWrite(file, options)
                For Each f In Features
                    Dim attributes As New AttributesTable
                    columns.ForEach(Sub(i) attributes.Add(Fields(i).Name, CInt(f.Value(i))))
                    writer.Write(New NetTopologySuite.Features.Feature(DirectCast(f.Shape, Polygon).ToShape(), attributes))
                Next
            End Using
        End Sub
    End Class

    Friend Class Feature
        Implements IFeature
        Private ReadOnly owner As FeatureClass
        Private ReadOnly values As Object()

        Friend Sub New(owner As FeatureClass)
            Me.owner = owner
            ReDim values(owner.Fields.Count - 1)
        End Sub

        Public Property Shape As IGeometry Implements IFeature.Shape

        Public Property Value(index As Integer) As Object Implements IFeature.Value
            Get
                Return values(index)
            End Get
            Set(v As Object)
                values(index) = v
            End Set
        End Property

        ''' <summary>
        ''' No object ID is assigned, so Value(0) stays Nothing, whereas ArcObjects gives a new
        ''' feature its OID when it is first stored.
        ''' </summary>
        Public Sub Store() Implements IFeature.Store
            owner.Store(Me)
        End Sub
    End Class
End Namespace
