' Stands in for the CAD host's API (Autodesk.AutoCAD.Colors): plain code written for this project.
Namespace Autodesk.AutoCAD.Colors
Public Enum ColorMethod
  ByLayer = 192
  ByBlock = 193
  ByAci = 195
End Enum

Public Class Color
  Public ReadOnly Property ColorMethod As ColorMethod
  Public ReadOnly Property ColorIndex As Short
  Private Sub New(method As ColorMethod, index As Short)
    ColorMethod = method : ColorIndex = index
  End Sub
  Public Shared Function FromColorIndex(colorMethod As ColorMethod, colorIndex As Short) As Color
    Select Case colorMethod
      Case ColorMethod.ByLayer : Return New Color(colorMethod, 256)
      Case ColorMethod.ByBlock : Return New Color(colorMethod, 0)
    End Select
    Return FromIndex(colorIndex)
  End Function
  Friend Shared Function FromIndex(index As Integer) As Color
    Return New Color(If(index = 256, ColorMethod.ByLayer, If(index = 0, ColorMethod.ByBlock, ColorMethod.ByAci)), CShort(index))
  End Function
End Class
End Namespace
