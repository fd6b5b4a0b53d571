' Holds the add-in's identity strings and the entry point that the host calls at load. Initialize
' keeps the first instance as a shared singleton and collects each distinct hook passed to it in
' that instance's list. GetHook scans that list for the first hook of a requested type, and
' My.ArcMap obtains the application this way. Shutdown clears the singleton, so GetHook returns
' Nothing afterwards until Initialize runs again.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Desktop.AddIns
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Display


Namespace My

    Module ThisAddIn

        Friend ReadOnly Property Name() As String
            Get
                Return "VSMKGSAddin"
            End Get
        End Property

        Friend ReadOnly Property AddInID() As String
            Get
                Return "{4a756be8-c04b-42a3-9150-a50f96bb8150}"
            End Get
        End Property

        Friend ReadOnly Property Company() As String
            Get
                Return "SELVIBEX"
            End Get
        End Property

        Friend ReadOnly Property Version() As String
            Get
                Return "1.0"
            End Get
        End Property

        Friend ReadOnly Property Description() As String
            Get
                Return "Type in a description for this Add-in."
            End Get
        End Property

        Friend ReadOnly Property Author() As String
            Get
                Return "Sam Rivera"
            End Get
        End Property

        Friend ReadOnly Property [Date]() As String
            Get
                Return "9/18/2012"
            End Get
        End Property

        Friend Class IDs
            'define your IDs (same Name attribute as in config.xml)

            Friend Shared ReadOnly Property PlumeButton() As String
                Get
                    Return "SELVIBEX_VSMKGSAddin_PlumeButton"
                End Get
            End Property

            Friend Shared ReadOnly Property MatchTool() As String
                Get
                    Return "SELVIBEX_VSMKGSAddin_MatchTool"
                End Get
            End Property
        End Class
    End Module
End Namespace


Namespace My.Internal

    ' Add-in starting point
    <DebuggerNonUserCode()> _
    <StartupObject()> _
    Public Class AddInStartupObject
        Inherits AddInEntryPoint

        Private m_addinHooks As List(Of Object)
        Private Shared _sAddInHostManager As AddInStartupObject

        Public Sub New()
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Overrides Function Initialize(ByVal hook As Object) As Boolean
            ' Only the first instance to initialize becomes the singleton. Later instances forward
            ' their hook to it and report False.
            Dim createSingleton As Boolean = _sAddInHostManager Is Nothing
            If createSingleton Then
                _sAddInHostManager = Me
                m_addinHooks = New List(Of Object)
                m_addinHooks.Add(hook)
            ElseIf Not _sAddInHostManager.m_addinHooks.Contains(hook) Then
                _sAddInHostManager.m_addinHooks.Add(hook)
            End If

            ' For example, a first call with hook A returns True and lists A. A second instance
            ' called with A returns False and leaves the list at one entry.
            Return createSingleton
        End Function

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Protected Overrides Sub Shutdown()
            ' Clearing the shared reference makes GetHook and GetThis return Nothing from this
            ' point on.
            _sAddInHostManager = Nothing
            m_addinHooks = Nothing
        End Sub

        <EditorBrowsable(EditorBrowsableState.Advanced)> _
        Friend Shared Function GetHook(Of T As Class)() As T
            If _sAddInHostManager IsNot Nothing Then
                ' List order decides the result: the earliest added hook of type T wins, so the
                ' hook from the first Initialize takes precedence.
                For Each o As Object In _sAddInHostManager.m_addinHooks
                    If TypeOf o Is T Then
                        Return DirectCast(o, T)
                    End If
                Next
            End If

            Return Nothing
        End Function

        Public Shared Function GetThis() As AddInStartupObject
            Return _sAddInHostManager
        End Function

    End Class
End Namespace
