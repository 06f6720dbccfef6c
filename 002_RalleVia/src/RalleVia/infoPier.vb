' Reads a pier block reference: its position, its width from a dynamic property, its starting tie
' count, diameter, spacing and unit parsed from one attribute, and its left and right extents.
' BeamTie uses these values to set where ties start at each end and to fill its end groups.
Imports JTBW_AutoCAD
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports CyriRa.Commons
Imports App.Resources

Namespace RalleVia
Public Class infoPier
    Friend Position As Point3d       'Pier Position
    Friend Width As Double           'Pier Width
    Friend Block As BlockReference  'Pier BlockReference
    Friend LeftExtent As Double
    Friend RightExtent As Double
    Friend BarCount As Integer       'Pier Starting Tie Quantity
    Friend Diameter As Double        'Pier Starting Tie Diameter
    Friend Spacing As Double         'Pier Starting Tie Spacing

    Friend IsMetric As Boolean

    Public Sub New(ByVal abref As AcadBlockReference)
        Me.Position = abref.BlockReference.Position
        Me.Width = abref.GetDynProp(LazyStringTable.GetString53(), Nothing)
        Me.Block = abref.BlockReference

        Dim starttie As String = abref.GetAttString(LazyStringTable.GetString54())
        Callbacks.RebarHelpers.ParseRebarText(starttie, Me.BarCount, Me.Diameter, Me.Spacing, Me.IsMetric)
        ' A zero count only shows a message, and the pier is still built. BeamTie then sees
        ' BarCount 0 and draws a single end line instead of a group.
        If Me.BarCount = 0 Then

            MessageBoxShow(LazyStringTable.GetString55() & starttie)
        End If


        With abref.BlockReference

            Dim IsLeftBearing As Boolean

            Dim DynamicProp As DynamicBlockReferenceProperty 'Dynamic declaration
            ' Property names are compared in upper case. A later match overwrites an earlier one.
            For Each DynamicProp In .DynamicBlockReferencePropertyCollection

                If DynamicProp.PropertyName.ToUpper = LazyStringTable.GetString56() Then
                    Me.LeftExtent = DynamicProp.Value
                ElseIf DynamicProp.PropertyName.ToUpper = LazyStringTable.GetString57() Then
                    Me.RightExtent = DynamicProp.Value
                ElseIf DynamicProp.PropertyName.ToUpper = LazyStringTable.GetString58() Then
                    IsLeftBearing = (DynamicProp.Value.ToString.ToUpper = LazyStringTable.GetString59())
                End If
            Next

            ' Unless the bearing property equals the table value, both extents grow by half the
            ' width. For example, width 400 with extents 100 and 100 gives 300 and 300.
            If Not IsLeftBearing Then
                Me.LeftExtent += Me.Width / 2
                Me.RightExtent += Me.Width / 2
            End If
        End With


    End Sub
End Class
End Namespace
