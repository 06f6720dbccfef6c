' Abstract base holding a start point and an end point as X and Y doubles, each kept in a private
' field behind an overridable property so derived items can change how a coordinate is read or
' stored.
Namespace RalleVia
    Public MustInherit Class BeamItem
        Private startXValue As Double
        Private endXValue As Double
        Private startYValue As Double
        Private endYValue As Double
        Public Overridable Property StartX As Double
            Get
                Return startXValue
            End Get
            Set(value As Double)
                startXValue = value
            End Set
        End Property
        Public Overridable Property StartY As Double
            Get
                Return startYValue
            End Get
            Set(value As Double)
                startYValue = value
            End Set
        End Property
        ''' <summary>
        ''' The lowercase endX and endY spellings are the public names, so overrides in derived
        ''' classes must use them exactly.
        ''' </summary>
        Public Overridable Property endX As Double
            Get
                Return endXValue
            End Get
            Set(value As Double)
                endXValue = value
            End Set
        End Property
        Public Overridable Property endY As Double
            Get
                Return endYValue
            End Get
            Set(value As Double)
                endYValue = value
            End Set
        End Property
    End Class
End Namespace
