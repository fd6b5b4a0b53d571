' Exposes the host application and its current document to the rest of the add-in through
' read-only properties. Application fetches the hook once from the startup object and caches it.
' Every other property is derived from Application by casting, so each returns Nothing when no
' hook is available yet or when the hook lacks that interface.
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI

Namespace My
    Module ArcMap

        Dim s_app As IApplication
        Dim s_docEvent As IDocumentEvents_Event

        Public ReadOnly Property Application() As IApplication
            Get
                'Cached the IApp so that it is not retrieved for every request.
                If s_app Is Nothing Then
                    ' TryCast yields Nothing if no hook implements IMxApplication, so the cache
                    ' stays empty and the lookup is retried on the next call.
                    s_app = TryCast(My.Internal.AddInStartupObject.GetHook(Of IMxApplication)(), IApplication)
                End If

                Return s_app
            End Get
        End Property

        Public ReadOnly Property Document() As IMxDocument
            Get
                If Not Application Is Nothing Then
                    Return TryCast(Application.Document, IMxDocument)
                Else
                    Return Nothing
                End If
            End Get
        End Property

        Public ReadOnly Property ThisApplication() As IMxApplication
            Get
                Return TryCast(Application, IMxApplication)
            End Get
        End Property

        Public ReadOnly Property DockableWindowManager() As IDockableWindowManager
            Get
                Return TryCast(Application, IDockableWindowManager)
            End Get
        End Property


        Public ReadOnly Property Events() As IDocumentEvents_Event
            Get
                ' The field is reassigned on every access instead of being cached, so it follows
                ' whichever document is current.
                s_docEvent = TryCast(Document, IDocumentEvents_Event)
                Return s_docEvent
            End Get
        End Property
    End Module
End Namespace
