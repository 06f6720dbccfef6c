' Beam item carrying top and bottom levels at its left and right ends, plus the piers at each end.
Namespace RalleVia
    Public Class BeamSection
        Inherits BeamItem
        Friend LeftTop As Double
        Friend LeftBottom As Double
        Friend RightTop As Double
        Friend RightBottom As Double
        ''' <summary>
        ''' Top minus bottom, so a top of 5 and bottom of 2 gives 3.
        ''' </summary>
        Public ReadOnly Property LeftHeight
            Get
                Return LeftTop - LeftBottom
            End Get
        End Property
        Public ReadOnly Property RightHeight
            Get
                Return RightTop - RightBottom
            End Get
        End Property
        Friend StartPier As infoPier
        Friend EndPier As infoPier

    End Class
End Namespace
