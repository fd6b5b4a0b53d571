' Stand-in for ESRI.ArcGIS.Desktop.AddIns, ArcMap's add-in base classes (ArcMap is not rebuilt): the
' host in Program.vb reaches the add-in's overrides through the Friend members here.
Namespace ESRI.ArcGIS.Desktop.AddIns

    ''' <summary>Marks the class that the host creates and initializes first.</summary>
    <AttributeUsage(AttributeTargets.Class)>
    Public Class StartupObjectAttribute
        Inherits Attribute
    End Class

    Public MustInherit Class AddInEntryPoint
        Protected Overridable Function Initialize(hook As Object) As Boolean
            Return True
        End Function

        Protected Overridable Sub Shutdown()
        End Sub

        Friend Function Start(hook As Object) As Boolean
            Return Initialize(hook)
        End Function

        Friend Sub [Stop]()
            Shutdown()
        End Sub
    End Class

    ''' <summary>What the host asks of a button and a tool alike.</summary>
    Public MustInherit Class AddInCommand
        Public Property Enabled As Boolean = True

        Protected Overridable Sub OnUpdate()
        End Sub

        Friend Function Update() As Boolean
            OnUpdate()
            Return Enabled
        End Function
    End Class

    Public MustInherit Class Button
        Inherits AddInCommand

        Protected Overridable Sub OnClick()
        End Sub

        Friend Sub Click()
            OnClick()
        End Sub
    End Class

    Public MustInherit Class Tool
        Inherits AddInCommand

        Protected Overridable Sub OnMouseDown(arg As MouseEventArgs)
        End Sub

        Friend Sub MouseDown(arg As MouseEventArgs)
            OnMouseDown(arg)
        End Sub

        ''' <summary>The click; the host sets the document's CurrentLocation to its map point.</summary>
        Public Class MouseEventArgs
        End Class
    End Class
End Namespace
