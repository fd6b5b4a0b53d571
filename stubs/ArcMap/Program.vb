' Stand-in for ArcMap, the host program (not rebuilt). It loads the add-in that config.xml declares,
' hands it an application whose document has one map in WGS 1984, creates the add-in's commands and
' reads typed commands, one a line: press ID, click ID X Y, layout, data, status, map, quit.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Desktop.AddIns
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Friend Class Application
    Implements IApplication, IMxApplication
    Public ReadOnly Property Document As Object = New MxDocument Implements IApplication.Document
    Public Property CurrentTool As Object Implements IApplication.CurrentTool
End Class

Public Module Program
    Private ReadOnly app As New Application
    Private ReadOnly commands As New Dictionary(Of String, AddInCommand)
    Private startupObject As AddInEntryPoint

    Sub Main(args As String())
        Load(args(0))
        Console.WriteLine("ready: " & String.Join(" ", commands.Keys))
        Dim line = Console.ReadLine()
        Do Until line Is Nothing OrElse line.Trim() = "quit"
            Console.WriteLine(Run(line))
            line = Console.ReadLine()
        Loop
        startupObject.Stop()
    End Sub

    ''' <summary>Loads the add-in that config.xml names, starts it with the application and creates its commands.</summary>
    Public Sub Load(config As String)
        Dim addIn = XElement.Load(config)
        Dim library = Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(config)), addIn.Element("Library").Value))
        startupObject = Activator.CreateInstance(library.GetTypes().First(Function(t) t.IsDefined(GetType(StartupObjectAttribute), False)))
        startupObject.Start(app)
        For Each declared As XElement In addIn.Element("Commands").Elements()
            commands(declared.@Name) = Activator.CreateInstance(library.GetType(declared.@Class, True))
        Next
    End Sub

    ''' <summary>Runs one typed command and returns the host's answer.</summary>
    Public Function Run(line As String) As String
        Dim words = line.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim document As MxDocument = app.Document
        Try
            Select Case words(0)
                Case "press", "click"
                    Dim command = commands(words(1))
                    ' Update runs OnUpdate only here, just before a typed press or click, and in
                    ' status. ArcMap calls it over and over while idle, so an add-in's enabled
                    ' state is checked far less often here.
                    If Not command.Update() Then Return words(1) & " is disabled"
                    If words(0) = "press" Then
                        DirectCast(command, Button).Click()
                    Else
                        app.CurrentTool = command
                        ' ArcMap sets CurrentLocation from the pointer on screen. Here the typed X
                        ' and Y are taken as map coordinates in the map's system, with no
                        ' transform, and the tool becomes current only at this click.
                        document.CurrentLocation = New Point With {.X = Double.Parse(words(2), CultureInfo.InvariantCulture),
                            .Y = Double.Parse(words(3), CultureInfo.InvariantCulture), .SpatialReference = document.DataView.SpatialReference}
                        DirectCast(command, Tool).MouseDown(New Tool.MouseEventArgs)
                    End If
                    Return words(0) & "ed " & words(1)
                Case "layout"
                    document.ActiveView = document.Layout
                Case "data"
                    document.ActiveView = document.DataView
                Case "status"
                    Return String.Join(vbLf, commands.Select(Function(c) c.Key & If(c.Value.Update(), " enabled", " disabled")))
                Case "map"
                    Return MapText(document)
                Case Else
                    Return "unknown command: " & line
            End Select
            Return "view: " & words(0)
        Catch ex As Exception
            Return "error: " & ex.Message
        End Try
    End Function

    ''' <summary>Each layer: its name, transparency, features (PM, vertices) and renderer; then the view's extent.</summary>
    Private Function MapText(document As MxDocument) As String
        Dim text As New StringBuilder
        For Each layer As FeatureLayer In document.DataView.Layers
            text.Append($"layer {layer.Name} transparency {layer.Transparency}" & vbLf)
            Dim features As FeatureClass = layer.FeatureClass
            For Each feature In features.Features
                text.Append($"  PM {feature.Value(features.FindField("PM"))}: {DirectCast(feature.Shape, Polygon).Points.Count} vertices" & vbLf)
            Next
            Dim renderer As UniqueValueRenderer = layer.Renderer
            For Each value In If(renderer?.Values, New List(Of String))
                Dim rgb = renderer.Symbols(value).Color.RGB
                text.Append($"  {value} {renderer.Label(value)}: {rgb And 255} {(rgb >> 8) And 255} {(rgb >> 16) And 255}" & vbLf)
            Next
        Next
        Dim extent = document.ActiveView.Extent
        Return text.Append($"extent {extent.XMin} {extent.YMin} {extent.XMax} {extent.YMax}").ToString()
    End Function
End Module
