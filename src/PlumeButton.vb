' Builds a polygon shapefile of plume outlines from a comma-delimited point file and adds it to
' the focused ArcMap map with category colours. The click handler reads rows of value, x and y,
' and closes a polygon each time the first-column value changes, storing that value in the PM
' field. It then hands the new layer to standardCats, which matches each feature's PM against
' ranges in an Access table to choose fill colour, label and layer transparency. The button is
' enabled only outside page layout and while the input text file exists. The click deletes that
' file once the layer is drawn, so each file yields one layer.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Desktop.AddIns
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem

Public Class PlumeButton
    Inherits ESRI.ArcGIS.Desktop.AddIns.Button
    Private pMxDocument As ESRI.ArcGIS.ArcMapUI.IMxDocument


    ''' <summary>
    ''' Runs the whole import in order: define fields, pick an unused file name, create the
    ''' shapefile, build one polygon per run of equal first-column values, add and zoom to the
    ''' layer, symbolize it, then delete the input file. Any failure jumps to errHand, which shows a
    ''' message and clears the current tool; features stored before the failure stay in the
    ''' shapefile.
    ''' </summary>
    Protected Overrides Sub OnClick()
        On Error GoTo errHand

        Dim lyr As ESRI.ArcGIS.Carto.ILayer
        Dim fLayer As ESRI.ArcGIS.Carto.FeatureLayer
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim mengeObj As Long
        Dim i As Long
        pMxDoc = My.ArcMap.Document
        pMap = pMxDoc.FocusMap
        Dim pSpatialReference As ISpatialReference
        pSpatialReference = pMap.SpatialReference
        Dim index As Integer
        Dim DataState As String
        Dim DataState2 As String
        Dim FileSpec As String
        Dim delx As String
        Dim pFields As IFields
        Dim fieldsEdit As IFieldsEdit
        Dim fld As IFieldEdit
        Dim pFeature As IFeature
        Dim pOwnerClass As IObjectClassDescription
        Dim GeoDatasets As IGeoDataset
        Dim pEnvelope As IEnvelope
        Dim pGeometryDef As IGeometryDef
        Dim geometryDefEdit As IGeometryDefEdit
        Dim mCollection As IPointCollection
        Dim points() As IPoint

        Dim pFeatLayer As IFeatureLayer
        Dim pDataset As IDataset
        Dim pFClass As IFeatureClass
        Dim strfile As String
        Dim strFileTab As String
        Dim x As Double
        Dim y As Double
        Dim j As Long

        pFields = New Fields
        fieldsEdit = pFields
        ' Only Shape and PM are declared here; the writes to Value(2) further down rely on the
        ' shapefile's own FID column taking index 0.
        fieldsEdit.FieldCount = 2

        ' Make the shape field. It doesn't need a precise geometry definition.
        geometryDefEdit = New GeometryDef
        With geometryDefEdit
            .GeometryType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
            .HasM = False
            .HasZ = False
            .SpatialReference = pSpatialReference
        End With

        fld = New Field
        With fld
            .Name = "Shape"
            .AliasName = "Geometry"
            .Type = esriFieldType.esriFieldTypeGeometry
            .GeometryDef = geometryDefEdit
        End With
        fieldsEdit.Field(0) = fld
        ' Other fields we want: Just PM for now
        fld = New Field
        With fld
            .Name = "PM"
            .AliasName = "Air Quality Index"
            .Type = esriFieldType.esriFieldTypeInteger
        End With
        fieldsEdit.Field(1) = fld

        FileSpec = "Plume.shp"

        Dim otherfile As String
        otherfile = "c:\vsmkgs\VSMKTab.TXT"
        Dim pUID As New UID
        pUID.Value = "{52353152-891A-11D0-BEC6-00805F7C4268}"
        strfile = "C:\vsmkgs\" & FileSpec
        Dim fso As Object
        fso = CreateObject("Scripting.FileSystemObject")
        ' Tries Plume.shp, then Plume1.shp, Plume2.shp and so on until the name is free, so an
        ' existing shapefile is not replaced; FileSpec keeps the bare name for CreateFeatureClass
        ' and for the layer name.
        Do While (fso.FileExists(strfile))
            index = index + 1
            strfile = "C:\vsmkgs\Plume" & index & ".shp"
            FileSpec = "Plume" & index & ".shp"

        Loop
        Dim pNewWorkspaceFactory As IWorkspaceFactory
        Dim pWorkspace As IFeatureWorkspace
        pNewWorkspaceFactory = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory
        pWorkspace = pNewWorkspaceFactory.OpenFromFile("c:\vsmkgs\", 0)
        pFClass = pWorkspace.CreateFeatureClass(FileSpec, pFields, pUID, Nothing, esriFeatureType.esriFTSimple, "Shape", "")

        mCollection = New Polygon
        mengeObj = 10000
        ' Vertices go into a fixed buffer of 10000 slots that j reindexes for each polygon; a
        ' single group with more rows than that raises an index error and ends in errHand.
        ReDim points(mengeObj - 1)
        j = 0
        Dim Concen As Integer = 1
        Dim TabEntry As String
        Dim TextLine As String
        Dim quotes As String
        Dim Values As String
        Dim goalStr As String
        Dim fld1 As Double
        Using textFieldParser1 As Microsoft.VisualBasic.FileIO.TextFieldParser = _
    New Microsoft.VisualBasic.FileIO.TextFieldParser(otherfile)
            With textFieldParser1
                'Set the Textfieldparser properties:
                'We have delimited.
                .TextFieldType = FileIO.FieldType.Delimited
                '"," will be the delimiter.
                .SetDelimiters(",")
                Dim currentRow1 As String()
                ' The first two rows are read and discarded; the third row seeds goalStr, the
                ' value whose rows are currently being collected.
                currentRow1 = textFieldParser1.ReadFields
                currentRow1 = textFieldParser1.ReadFields
                currentRow1 = textFieldParser1.ReadFields
                goalStr = Convert.ToDouble(currentRow1(0))
                fld1 = Convert.ToDouble(currentRow1(0))
                ' Multiple reading, until ReadFields returns Nothing past the last row.
                Do Until currentRow1 Is Nothing
                    fld1 = Convert.ToDouble(currentRow1(0))
                    ' A row with the current value adds a vertex and advances. When the value
                    ' changes, the Else branch stores the finished polygon with goalStr as PM and
                    ' starts a new polygon, but reads no row, so the same row is tested again and
                    ' becomes the first vertex of the next polygon. For rows 1,10,20 then 1,11,21
                    ' then 2,30,40, the first feature gets PM 1 and two vertices, and the third
                    ' row opens the PM 2 polygon.
                    If goalStr = fld1 Then
                        x = Convert.ToDouble(currentRow1(1))
                        y = Convert.ToDouble(currentRow1(2))
                        points(j) = New Point
                        points(j).X = x
                        points(j).Y = y
                        mCollection.AddPoint(points(j))
                        j = j + 1
                        currentRow1 = textFieldParser1.ReadFields
                    Else
                        j = 0
                        pFeature = pFClass.CreateFeature
                        pFeature.Shape = mCollection
                        pFeature.Value(2) = goalStr
                        pFeature.Store()
                        goalStr = fld1
                        Concen = Concen + 1
                        mCollection = New Polygon
                    End If

                Loop
            End With
        End Using
        j = 0
        ' The loop ends without storing the last group, so it is written here after the parser is
        ' closed.
        pFeature = pFClass.CreateFeature
        pFeature.Shape = mCollection
        pFeature.Value(2) = goalStr
        pFeature.Store()
        goalStr = fld1
        Concen = Concen + 1

        ' add the layer to the map

        pFeatLayer = New FeatureLayer
        pFeatLayer.FeatureClass = pFClass
        pFeatLayer.Name = FileSpec
        ' The layer takes the file name, which keeps it apart from earlier plume layers in the
        ' table of contents.
        pMxDoc.AddLayer(pFeatLayer)

        'call out the extent
        GeoDatasets = pFClass
        pEnvelope = GeoDatasets.Extent
        ' Zooms the active view to the new feature class so the whole plume is in sight.
        pMxDoc.ActiveView.Extent = pEnvelope

        ' refresh the view
        pMxDoc.ActiveView.Refresh()

        'Call out the symbology
        mengeObj = pMxDoc.FocusMap.LayerCount

        'Loop to find the layer to edit
        For i = 0 To mengeObj Step 1
            If pMxDoc.FocusMap.Layer(i).Name = FileSpec Then
                Exit For
            End If

        Next

        ' Symbology is applied once the layer is in the map, and standardCats refreshes the view
        ' itself.
        standardCats(pFeatLayer)
        pMxDoc.UpdateContents()
        pMxDoc.ActiveView.Refresh()
        ' Removing the input makes PlumeButton_Enabled return False on the next update, so the
        ' same data is not imported twice.
        If Len(Dir("c:\vsmkgs\VSMKTab.TXT")) > 0 Then
            Kill("c:\vsmkgs\VSMKTab.TXT")
        End If

        Return
errHand:
        MsgBox("Error in PlumeButton_Click")
        My.ArcMap.Application.CurrentTool = Nothing

    End Sub

    ''' <summary>
    ''' Returns True only when the data view, not page layout, is active and the input text file is
    ''' present; on an error it shows a message and falls through with the default False.
    ''' </summary>
    Private Function PlumeButton_Enabled() As Boolean
        On Error GoTo errHand
        Dim pMxDoc As IMxDocument
        Dim pActiveView As IActiveView
        pMxDoc = My.ArcMap.Document
        pActiveView = pMxDoc.ActiveView

        If TypeOf pActiveView Is IPageLayout Then
            Return False
        End If

        If Len(Dir("c:\vsmkgs\VSMKTab.TXT")) > 0 Then
            Return True
        Else
            Return False
        End If

errHand:
        MsgBox("Error in PlumeButton_Enabled")

    End Function
    ''' <summary>
    ''' Builds a unique value renderer on PM with one class per feature, taking colour, label and
    ''' transparency from the Cat_AQI_PM_Hourly table in Vsmoke.mdb. Rows are read in table order.
    ''' Column 1 is each category's upper bound and the previous row's bound is its exclusive lower
    ''' bound, so the table must be sorted ascending.
    ''' </summary>
    Private Sub standardCats(ByVal SomeLayer As ESRI.ArcGIS.Carto.IGeoFeatureLayer)
        On Error GoTo errHand

        Dim i As Integer
        Dim PMValue As Long
        Dim pRgbColor As IRgbColor
        Dim valueString As String
        Dim uvr As IUniqueValueRenderer
        Dim pMxDoc As IMxDocument
        Dim NewTransparency As Integer
        Dim pFeatureClass As IFeatureClass
        Dim fieldIndex As Integer
        Dim pFeatureCursor As IFeatureCursor
        Dim pFeature As IFeature
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureWorkspace As IFeatureWorkspace
        Dim pLayerEffects As ILayerEffects
        Dim pRow As IRow
        Dim pStandaloneTbl As IStandaloneTable
        Dim pSimpleFillSymbol As ISimpleFillSymbol
        Dim pCursor As ICursor
        Dim pTable As ITable
        Dim pLabel As String
        Dim pWorkspace As IWorkspace
        Dim pWorkspaceFactory As IWorkspaceFactory
        Dim IdColor As Long
        Dim thisString As String

        uvr = New UniqueValueRenderer
        uvr.FieldCount = 1
        uvr.Field(0) = "PM"

        pFeatureLayer = SomeLayer
        pFeatureClass = pFeatureLayer.FeatureClass
        pFeatureCursor = pFeatureClass.Search(Nothing, False)
        pFeature = pFeatureCursor.NextFeature
        pRgbColor = New RgbColor
        pMxDoc = My.ArcMap.Document

        pWorkspaceFactory = CreateObject("esriDataSourcesGDB.AccessWorkspaceFactory")
        pWorkspace = pWorkspaceFactory.OpenFromFile("C:\vsmkgs\Vsmoke.mdb", 0)
        pFeatureWorkspace = pWorkspace
        pTable = pFeatureWorkspace.OpenTable("Cat_AQI_PM_Hourly")
        pStandaloneTbl = New StandaloneTable
        pStandaloneTbl.Table = pTable

        i = 0
        pCursor = pStandaloneTbl.Table.Search(Nothing, False)
        pRow = pCursor.NextRow

        Do While Not pFeature Is Nothing
            PMValue = pFeature.Value(pFeatureClass.FindField("PM"))
            Dim LagVal As Double
            LagVal = 0
            Do While Not pRow Is Nothing
                ' With upper bounds 50 and 100, a PM of 75 fails the first row (0 < 75 <= 50) and
                ' matches the second (50 < 75 <= 100). Columns 3 to 5 give red, green and blue,
                ' column 2 the label and column 6 the transparency. A PM of 0 or less matches no
                ' row and gets no class.
                If PMValue > LagVal And PMValue <= pRow.Value(1) Then
                    pSimpleFillSymbol = New ESRI.ArcGIS.Display.SimpleFillSymbol
                    pRgbColor.RGB = RGB(pRow.Value(3), pRow.Value(4), pRow.Value(5))
                    pSimpleFillSymbol.Color = pRgbColor
                    uvr.AddValue(pFeature.Value(pFeatureClass.FindField("PM")), "Air quality Index", pSimpleFillSymbol)
                    thisString = pRow.Value(2)
                    uvr.Label(PMValue) = thisString
                    NewTransparency = pRow.Value(6)
                End If
                LagVal = pRow.Value(1)
                pRow = pCursor.NextRow
            Loop
            i = i + 1
            pCursor = Nothing
            ' A fresh cursor restarts the category table at its first row for the next feature,
            ' because the inner loop has used up the previous one.
            pCursor = pStandaloneTbl.Table.Search(Nothing, False)
            pRow = pCursor.NextRow
            pFeature = pFeatureCursor.NextFeature

        Loop

        If TypeOf SomeLayer Is ILayerEffects Then
            pLayerEffects = SomeLayer
            ' NewTransparency is the last matched row's, and it is applied to the whole layer.
            pLayerEffects.Transparency = NewTransparency
        End If
        SomeLayer.Renderer = uvr
        pMxDoc.ActiveView.ContentsChanged()
        pMxDoc.UpdateContents()
        pMxDoc.ActiveView.Refresh()
        pWorkspace = Nothing
        Exit Sub
errHand:
        MsgBox("Error in UniqueValueRenderer")

    End Sub

    ''' <summary>
    ''' ArcMap polls this on each update, and the button ends up enabled exactly when
    ''' PlumeButton_Enabled returns True.
    ''' </summary>
    Protected Overrides Sub OnUpdate()
        Enabled = My.ArcMap.Application IsNot Nothing
        Enabled = PlumeButton_Enabled()
    End Sub


End Class
