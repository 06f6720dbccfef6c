Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports JTBW_AutoCAD

Namespace RalleVia
''' <summary>
''' A callout of the beam detail. Bars and ties collect their callouts with NewCallout while they
''' are drawn, and DrawThis then places them all. The shared sizes scale with the callout scale.
''' </summary>
Public Class BeamCallout
    ''' <summary>
    ''' The callout's distance from the point it marks.
    ''' </summary>
    Friend Shared CalloutOffset As Double = 12
    ''' <summary>
    ''' The width of the drawn bar lines.
    ''' </summary>
    Friend Shared LineWidth As Double = 0.5
    ''' <summary>
    ''' The size that text heights and bar insets derive from.
    ''' </summary>
    Friend Shared BaseSize As Double = 12.5
    ''' <summary>
    ''' The callouts collected and not yet drawn.
    ''' </summary>
    Friend Shared Collected As New List(Of BeamCallout)
    ''' <summary>
    ''' The middle of the beam in X: callouts of tie groups right of it point to the right.
    ''' </summary>
    Friend Shared CalloutsX As Double
    ''' <summary>
    ''' The scale of the beam callout, which the sizes above follow.
    ''' </summary>
    Friend Shared CalloutScale As Double = 1
    Friend Shared Drawing As AcadDrawing
    Private Shared LayerId As ObjectId
    Friend Const LayerName As String = "BEAM CALLOUTS"

    Private NoteText As String
    Private ExtraNote As String
    Private ScheduleText As String
    Private FromPoint As Point2d
    Private ToPoint As Point2d
    Private Above As Boolean
    Private ToRight As Boolean
    Private Offset As Double
    ''' <summary>
    ''' Set for the callout of a tie group at a beam end.
    ''' </summary>
    Friend AtBeamEnd As Boolean
    ''' <summary>
    ''' Further points that the callout's leader reaches, one line to each.
    ''' </summary>
    Friend LeaderPoints As New List(Of Point3d)

    ''' <summary>
    ''' Sets the sizes for the current scale.
    ''' </summary>
    Friend Shared Sub InitializeCallout()
        CalloutOffset = 12 * CalloutScale
        LineWidth = 0.5 * CalloutScale
        BaseSize = 12.5 * CalloutScale
    End Sub

    ''' <summary>
    ''' Makes the callout layer when it is missing, in the drawing that DrawThis draws into.
    ''' </summary>
    Friend Shared Sub CreateLayer(ByVal dwg As AcadDrawing)
        Drawing = dwg
        Dim layers As LayerTable = dwg.Layers(OpenMode.ForRead)
        If Not layers.Has(LayerName) Then
            Dim layer As New LayerTableRecord()
            layer.Name = LayerName
            layer.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 3)
            layers.UpgradeOpen()
            layers.Add(layer)
            dwg.Transaction.AddNewlyCreatedDBObject(layer, True)
        End If
        LayerId = layers(LayerName)
    End Sub

    ''' <summary>
    ''' Collects a callout marking the stretch from fromPt to toPt, placed above or below it at the
    ''' offset (NaN for the default). label is the beam's label, which the callout shows.
    ''' </summary>
    Friend Shared Function NewCallout(ByVal noteText As String, ByVal extraNote As String, ByVal scheduleText As String, ByVal label As String,
                                      ByVal fromPt As Point2d, ByVal toPt As Point2d, ByVal above As Boolean, ByVal toRight As Boolean, ByVal offset As Double) As BeamCallout
        Dim callout As New BeamCallout With {.NoteText = noteText, .ExtraNote = extraNote, .ScheduleText = scheduleText,
            .FromPoint = fromPt, .ToPoint = toPt, .Above = above, .ToRight = toRight, .Offset = offset}
        Collected.Add(callout)
        Return callout
    End Function

    ''' <summary>
    ''' Inserts every collected callout and draws a leader line from its anchor to each of its
    ''' further points, all on the callout layer, which is current meanwhile. Then it empties the
    ''' collection.
    ''' </summary>
    Friend Shared Sub DrawThis()
        Dim previousLayer As ObjectId = Drawing.Database.Clayer
        Drawing.Database.Clayer = LayerId
        Dim space As New AcadBlock(Drawing.CurSpace(OpenMode.ForRead), Drawing)
        For Each callout As BeamCallout In Collected
            With callout
                Dim toRight As Boolean = .ToRight Or (.AtBeamEnd And .FromPoint.X > CalloutsX)
                Callbacks.RebarHelpers.InsertCallout(.NoteText, .ScheduleText, Drawing, .FromPoint, .ToPoint, .Above, .Offset, .ExtraNote, toRight)
                Dim anchor As New Point3d(.FromPoint.X * 0.6 + .ToPoint.X * 0.4, .FromPoint.Y, 0)
                For Each point As Point3d In .LeaderPoints
                    space.AddLine(anchor, point)
                Next
            End With
        Next
        Collected.Clear()
        Drawing.Database.Clayer = previousLayer
    End Sub
End Class
End Namespace
