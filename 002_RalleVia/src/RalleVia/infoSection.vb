' Reads a beam section block reference into its extents, height, start and end offsets and gap.
' All values are read through ValX with a feet flag taken from a unit attribute. BeamTie trims tie
' lines by the offsets and takes two gaps off the height legs.
Imports Autodesk.AutoCAD.DatabaseServices
Imports CyriRa.Commons
Imports JTBW_AutoCAD
Imports App.Resources

Namespace RalleVia
Public Class infoSection
    Inherits BeamItem
    Friend Height As Double

    ''' <summary>
    ''' These defaults are overwritten once the height check passes.
    ''' </summary>
    Friend StartOffset As Double = 2
    Friend EndOffset As Double = 2
    Friend Gap As Double = 1

    Public Sub New(ByVal abref As AcadBlockReference)
        Dim eX As Extents3d = abref.BlockReference.GeometricExtents
        Me.StartX = eX.MinPoint.X
        Me.endX = eX.MaxPoint.X
        Me.StartY = eX.MinPoint.Y
        Me.endY = eX.MaxPoint.Y
        Dim tempstring As String
        Dim IsFeet As Boolean = False
        tempstring = abref.GetAttString(LazyStringTable.GetString60())
        If tempstring <> LazyStringTable.GetString44() Then
            IsFeet = (tempstring.Substring(0, 1).ToUpper = LazyStringTable.GetString27())
        End If

        Me.Height = ValX(abref.GetAttString(LazyStringTable.GetString53()), IsFeet)
        ' A height of zero or less raises error 2411 before any offset is read.
        If Me.Height <= 0 Then
            Err.Raise(2411, , LazyStringTable.GetString187())
            Exit Sub
        End If

        tempstring = abref.GetAttString(LazyStringTable.GetString188())
        Me.StartOffset = ValX(tempstring, IsFeet)

        tempstring = abref.GetAttString(LazyStringTable.GetString189())
        Me.EndOffset = ValX(tempstring, IsFeet)

        tempstring = abref.GetAttString(LazyStringTable.GetString190())
        Me.Gap = ValX(tempstring, IsFeet)
    End Sub


End Class
End Namespace
