' Stands in for the CAD host's API (Autodesk.AutoCAD.Geometry): plain code written for this project.
Imports System.Math
Namespace Autodesk.AutoCAD.Geometry
Public Structure Point2d
  Public ReadOnly Property X As Double
  Public ReadOnly Property Y As Double
  Public Sub New(x As Double, y As Double)
    Me.X = x : Me.Y = y
  End Sub
  Public Function GetDistanceTo(point As Point2d) As Double
    Return Sqrt((X - point.X) ^ 2 + (Y - point.Y) ^ 2)
  End Function
End Structure

Public Structure Vector3d
  Public ReadOnly Property X As Double
  Public ReadOnly Property Y As Double
  Public ReadOnly Property Z As Double
  Public Sub New(x As Double, y As Double, z As Double)
    Me.X = x : Me.Y = y : Me.Z = z
  End Sub
  Public Function TransformBy(leftSide As Matrix3d) As Vector3d
    Return leftSide.Apply(X, Y, Z, 0)
  End Function
End Structure

Public Structure Point3d
  Public ReadOnly Property X As Double
  Public ReadOnly Property Y As Double
  Public ReadOnly Property Z As Double
  Public Sub New(x As Double, y As Double, z As Double)
    Me.X = x : Me.Y = y : Me.Z = z
  End Sub
  Public Shared ReadOnly Property Origin As New Point3d(0, 0, 0)
  Public Function DistanceTo(point As Point3d) As Double
    Return Sqrt((X - point.X) ^ 2 + (Y - point.Y) ^ 2 + (Z - point.Z) ^ 2)
  End Function
  Public Function TransformBy(leftSide As Matrix3d) As Point3d
    Dim v = leftSide.Apply(X, Y, Z, 1)
    Return New Point3d(v.X, v.Y, v.Z)
  End Function
  Public Function Add(value As Vector3d) As Point3d
    Return New Point3d(X + value.X, Y + value.Y, Z + value.Z)
  End Function
  Public Shared Operator +(p As Point3d, v As Vector3d) As Point3d
    Return p.Add(v)
  End Operator
  Public Shared Operator -(p As Point3d, v As Vector3d) As Point3d
    Return New Point3d(p.X - v.X, p.Y - v.Y, p.Z - v.Z)
  End Operator
End Structure

Public Structure Scale3d
  Public ReadOnly Property X As Double
  Public ReadOnly Property Y As Double
  Public ReadOnly Property Z As Double
  Public Sub New(factor As Double)
    Me.New(factor, factor, factor)
  End Sub
  Public Sub New(x As Double, y As Double, z As Double)
    Me.X = x : Me.Y = y : Me.Z = z
  End Sub
End Structure

Public Class Line3d
  Friend ReadOnly P1, P2 As Point3d
  Public Sub New(point1 As Point3d, point2 As Point3d)
    P1 = point1 : P2 = point2
  End Sub
End Class

''' <summary>An affine transform: a 3x3 linear part and a displacement, rows of four in E.</summary>
Public Structure Matrix3d
  Private ReadOnly E() As Double ' Nothing means the identity
  Private Sub New(e() As Double)
    Me.E = e
  End Sub
  Private Function G(i As Integer) As Double
    If E Is Nothing Then Return If(i = 0 OrElse i = 5 OrElse i = 10, 1.0, 0.0)
    Return E(i)
  End Function
  Friend Function Apply(x As Double, y As Double, z As Double, w As Double) As Vector3d
    Return New Vector3d(G(0) * x + G(1) * y + G(2) * z + G(3) * w, G(4) * x + G(5) * y + G(6) * z + G(7) * w, G(8) * x + G(9) * y + G(10) * z + G(11) * w)
  End Function
  Friend Shared Function About(l() As Double, c As Point3d) As Matrix3d
    Dim m As New Matrix3d({l(0), l(1), l(2), 0, l(3), l(4), l(5), 0, l(6), l(7), l(8), 0})
    Dim v = m.Apply(c.X, c.Y, c.Z, 0)
    m.E(3) = c.X - v.X : m.E(7) = c.Y - v.Y : m.E(11) = c.Z - v.Z
    Return m
  End Function
  Public Shared ReadOnly Property Identity As Matrix3d
    Get
      Return New Matrix3d(Nothing)
    End Get
  End Property
  Public Shared Function Displacement(vector As Vector3d) As Matrix3d
    Return New Matrix3d({1, 0, 0, vector.X, 0, 1, 0, vector.Y, 0, 0, 1, vector.Z})
  End Function
  Public Shared Function Scaling(scaleAll As Double, center As Point3d) As Matrix3d
    Return About({scaleAll, 0, 0, 0, scaleAll, 0, 0, 0, scaleAll}, center)
  End Function
  Public Shared Function Rotation(angle As Double, axis As Vector3d, center As Point3d) As Matrix3d
    Dim n = Sqrt(axis.X ^ 2 + axis.Y ^ 2 + axis.Z ^ 2)
    Dim x = axis.X / n, y = axis.Y / n, z = axis.Z / n, c = Cos(angle), s = Sin(angle), k = 1 - c
    Return About({c + x * x * k, x * y * k - z * s, x * z * k + y * s,
           y * x * k + z * s, c + y * y * k, y * z * k - x * s,
           z * x * k - y * s, z * y * k + x * s, c + z * z * k}, center)
  End Function
  ''' <summary>Mirror in the XY plane about the line (Z is kept).</summary>
  Public Shared Function Mirroring(line As Line3d) As Matrix3d
    Dim dx = line.P2.X - line.P1.X, dy = line.P2.Y - line.P1.Y, n = Sqrt(dx * dx + dy * dy)
    Dim a = dx / n, b = dy / n
    Return About({a * a - b * b, 2 * a * b, 0, 2 * a * b, b * b - a * a, 0, 0, 0, 1}, line.P1)
  End Function
  Public Function Inverse() As Matrix3d
    Dim a = G(0), b = G(1), c = G(2), d = G(4), k = G(5), f = G(6), u = G(8), v = G(9), w = G(10)
    Dim det = a * (k * w - f * v) - b * (d * w - f * u) + c * (d * v - k * u)
    If det = 0 Then Throw New Runtime.Exception("eInvalidInput: the matrix has no inverse")
    Dim l() As Double = {(k * w - f * v) / det, (c * v - b * w) / det, (b * f - c * k) / det,
              (f * u - d * w) / det, (a * w - c * u) / det, (c * d - a * f) / det,
              (d * v - k * u) / det, (b * u - a * v) / det, (a * k - b * d) / det}
    Dim m As New Matrix3d({l(0), l(1), l(2), 0, l(3), l(4), l(5), 0, l(6), l(7), l(8), 0})
    Dim t = m.Apply(G(3), G(7), G(11), 0)
    m.E(3) = -t.X : m.E(7) = -t.Y : m.E(11) = -t.Z
    Return m
  End Function
  Public Shared Operator *(a As Matrix3d, b As Matrix3d) As Matrix3d
    Dim r(11) As Double
    For row = 0 To 2
      For col = 0 To 3
        r(row * 4 + col) = a.G(row * 4) * b.G(col) + a.G(row * 4 + 1) * b.G(4 + col) + a.G(row * 4 + 2) * b.G(8 + col) + If(col = 3, a.G(row * 4 + 3), 0)
      Next
    Next
    Return New Matrix3d(r)
  End Operator
End Structure
End Namespace
