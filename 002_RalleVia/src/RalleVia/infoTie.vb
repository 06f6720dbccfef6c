' Holds the data for one tie, read from a block reference in the drawing. Its horizontal span
' comes from the block's geometric extents. Sequence, diameter, spacing and the metric flag are
' parsed from one attribute, and the mark is taken from another. The text properties put the
' metric or imperial rebar symbol from settings in front of a diameter. Clone copies the values
' into a new instance.
Imports System.Linq
Imports Autodesk.AutoCAD.DatabaseServices
Imports App.Resources
Imports Callbacks
Imports JTBW_AutoCAD
Imports CyriRa

Namespace RalleVia
Public Class infoTie
 Inherits BeamItem

  Friend Sequence As Integer
  Friend IsMetric As Boolean
  Friend Diameter As Double
  Friend Mark As String
  Friend Spacing As Double
  Friend Group As Integer
  Friend Index As Integer
  Friend Length As Double
  Friend Offset As Double
  Friend LeftDiameter As Double
  Friend RightDiameter As Double
  Friend IsLeftMetric As Boolean
  Friend IsRightMetric As Boolean

  Public ReadOnly Property DiameterText As Object
    Get
      ' For example, with IsMetric true and Diameter 12, the result is the metric symbol followed
      ' by "12".
      DiameterText = IIf(IsMetric, Commons.Settings_RebarSymbolM, Commons.Settings_RebarSymbolI) + Diameter.ToString
    End Get
  End Property

  Public ReadOnly Property leftDiameterText As Object
    Get
      leftDiameterText = IIf(IsLeftMetric, Commons.Settings_RebarSymbolM, Commons.Settings_RebarSymbolI) + LeftDiameter.ToString
    End Get
  End Property

  Public ReadOnly Property rightDiameterText As Object
    Get
      rightDiameterText = IIf(IsRightMetric, Commons.Settings_RebarSymbolM, Commons.Settings_RebarSymbolI) + RightDiameter.ToString
    End Get
  End Property

  ''' <summary>
  ''' Private, so outside code must start from a block reference; Clone uses it to build copies.
  ''' </summary>
  Private Sub New()
  End Sub

  'Create a tie/stirup information object from an insert block (ACADBlockReference) read from the drawing
  Public Sub New (abref As AcadBlockReference)
    Dim e As Extents3d = abref.BlockReference.GeometricExtents

    ' StartX and endX are the minimum and maximum X of the block's extents.
    Me.StartX = e.MinPoint.X
    Me.endX = e.MaxPoint.X

    ' Group, Index, Length, Offset and the left and right values are not set here and keep their
    ' defaults.
    RebarHelpers.ParseRebarText(abref.GetAttString(LazyStringTable.GetString191()), Me.Sequence, Me.Diameter, Me.Spacing, Me.IsMetric)
    Me.Mark = abref.GetAttString(LazyStringTable.GetString195())
  End Sub

  Public Function Clone() As infoTie
    ' Copies StartX, endX and each of the thirteen fields declared in this class.
    Dim ret = New infoTie
    ret.StartX = Me.StartX
    ret.endX = Me.endX
    ret.Sequence = Me.Sequence
    ret.IsMetric = Me.IsMetric
    ret.Diameter = Me.Diameter
    ret.Mark = Me.Mark
    ret.Spacing = Me.Spacing
    ret.Group = Me.Group
    ret.Length = Me.Length
    ret.LeftDiameter = Me.LeftDiameter
    ret.IsLeftMetric = Me.IsLeftMetric
    ret.Index = Me.Index
    ret.Offset = Me.Offset
    ret.RightDiameter = Me.RightDiameter
    ret.IsRightMetric = Me.IsRightMetric
    Return ret
  End Function
End Class
End Namespace
