Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Desktop.AddIns
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesFile

Public Class MatchTool
    Inherits Tool

    'Create the match tool for creating smoke plumes
    Public Sub New()
    End Sub
    Dim pPlumeNotDrawn As Boolean
    Dim PlumeButton_Enabled As Boolean
    Dim pMxDoc As IMxDocument


    Protected Overrides Sub OnUpdate()
        Me.Enabled = My.ArcMap.Application IsNot Nothing
        ' This call decides the final Enabled value.
        Me.Enabled = MatchTool_Enabled()
    End Sub
    Public Function MatchTool_Enabled() As Boolean
        On Error GoTo ErrorHandler
        pMxDoc = My.ArcMap.Document
        Dim pView As IActiveView = pMxDoc.ActiveView

        PlumeButton_Enabled = False
        ' PlumeButton_Enabled is set False on the line above, so only a page layout view
        ' disables the tool.
        If (TypeOf pView Is IPageLayout) Or (PlumeButton_Enabled = True) Then
            Return False
        Else
            Return True
        End If
' On an error the function shows the message and returns False.
ErrorHandler:
        MsgBox("Error in Match_tool_enabled")

    End Function

    Protected Overrides Sub OnMouseDown(ByVal arg As MouseEventArgs)
        On Error GoTo ErrorHandler
        Dim uid As New UID()


        'if the mouse button is clicked begin drawing a plume
        pPlumeNotDrawn = True
        Dim FileNumber As Long = FreeFile()
        If Len(Dir("c:\vsmkgs\VSMKXY.TXT")) > 0 Then Kill("c:\vsmkgs\VSMKXY.TXT")
        FileOpen(FileNumber, "c:\vsmkgs\VSMKXY.TXT", OpenMode.Output)

        'Create coodinate points in XY
        Dim pDoc As IMxDocument
        pDoc = My.ArcMap.Application.Document
        If pDoc.CurrentLocation.IsEmpty = True Then FileClose(FileNumber) : Exit Sub
        Dim pClone As IClone
        pClone = pDoc.CurrentLocation
        ' Work on a copy so that projecting it leaves the document's current location
        ' unchanged.
        Dim pClonedPnt As IPoint = pClone.Clone() ' Deep copy the first point.
        ' pGeom is the same object as pClonedPnt, so the projection below changes the X and Y
        ' read afterward.
        Dim pGeom As IGeometry = pClonedPnt

        ' Map coordinates are written first and latitude/longitude second, so whatever reads
        ' the file depends on this order.
        Write(FileNumber, pClonedPnt.X, pClonedPnt.Y)

        'Create coodinate points in Lat/Long
        Dim pGCS As IGeographicCoordinateSystem
        Dim pSRefFact As ISpatialReferenceFactory

        pSRefFact = New SpatialReferenceEnvironment
        ' 4326 is the WGS 1984 geographic system. After projection X holds longitude and Y
        ' holds latitude.
        pGCS = pSRefFact.CreateGeographicCoordinateSystem(4326)

        Dim pSR As ISpatialReference = pGCS
        ' An origin of -180, -90 with 1,000,000 units per degree gives a coordinate grid step
        ' of 0.000001 degree.
        pSR.SetFalseOriginAndUnits(-180, -90, 1000000)
        pGeom.Project(pSR)
        Write(FileNumber, pClonedPnt.X, pClonedPnt.Y)
        FileClose(FileNumber)

        'Start the GUI for the WRF model that will match run settings
        If Len(Dir("c:\vsmkgs\VSMKTab.TXT")) > 0 Then Kill("c:\vsmkgs\VSMKTab.TXT")
        Dim result As Object
        ' Shell returns as soon as the program starts and does not wait for it to finish.
        result = Shell("C:\vsmkgs\smoke.exe", AppWinStyle.NormalFocus)
        Exit Sub
ErrorHandler:
        FileClose(FileNumber)
        MsgBox("Error in Match_tool_MouseDown")

    End Sub

    Protected Sub OnClick()

    End Sub


End Class
