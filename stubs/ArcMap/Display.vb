' Stand-in for ESRI.ArcGIS.Display, ArcObjects' colours and symbols: plain values, nothing is drawn.
Namespace ESRI.ArcGIS.Display

    Public Interface IRgbColor
        ''' <summary>The colour as VB's RGB(red, green, blue) gives it.</summary>
        Property RGB As Integer
    End Interface

    Public Class RgbColor
        Implements IRgbColor
        Public Property RGB As Integer Implements IRgbColor.RGB
    End Class

    Public Interface ISimpleFillSymbol
        Property Color As IRgbColor
    End Interface

    Public Class SimpleFillSymbol
        Implements ISimpleFillSymbol
        Private rgbValue As Integer

        ''' <summary>Keeps the colour's value as it is when set, not the colour object.</summary>
        Public Property Color As IRgbColor Implements ISimpleFillSymbol.Color
            Get
                Return New RgbColor With {.RGB = rgbValue}
            End Get
            Set(value As IRgbColor)
                rgbValue = value.RGB
            End Set
        End Property
    End Class
End Namespace
