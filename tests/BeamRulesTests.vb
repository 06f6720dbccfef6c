Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports CyriRa
Imports RalleVia
Imports Toolbox
Imports Xunit
Imports HookKind = RalleVia.BeamRebar.HookKind

''' <summary>
''' The rules the beam engine rests on: bar end types, bar texts, splitting, breaking, hooks and
''' end lengths, the reading of the beam outline into sections, and the tie placement loop.
''' </summary>
Public Class BeamRulesTests
    Public Sub New()
        OpenDrawing()
        RebarItem.ImperialHookTable = New RTable("SIZE, S152" & vbLf & "4, 6", False)
    End Sub

    Private Shared Function Pline(ParamArray points As Double()) As Polyline
        Dim result As New Polyline()
        For i As Integer = 0 To points.Length - 1 Step 2
            result.AddVertexAt(i \ 2, New Point2d(points(i), points(i + 1)), 0, 0, 0)
        Next
        Return result
    End Function

    Private Shared Function EndTypes(line As Polyline, ByRef startType As HookKind, ByRef endType As HookKind, ByRef reversed As Boolean) As Boolean
        Dim first, last As Point3d
        Return Callbacks.RebarHelpers.DetermineEndTypes(line, first, last, startType, endType, reversed)
    End Function

    <Fact>
    Public Sub EndTypesFollowTheEndLegs()
        Dim startType, endType As HookKind
        Dim reversed As Boolean
        Assert.True(EndTypes(Pline(0, 100, 0, 0, 1000, 0, 1000, 100), startType, endType, reversed))
        Assert.Equal({HookKind.Standard90, HookKind.Standard90}, {startType, endType})
        Assert.False(reversed)
        EndTypes(Pline(0, 100, 0, 0, 1000, 0, 1000, -100), startType, endType, reversed)
        Assert.True(reversed)
        ' A short leg keeps the type passed in; a leg that is not vertical is no hook, but an anchor stays.
        startType = HookKind.Split : endType = HookKind.Anchor
        EndTypes(Pline(0, 3, 0, 0, 1000, 0, 1200, 50), startType, endType, reversed)
        Assert.Equal({HookKind.Split, HookKind.Anchor}, {startType, endType})
        startType = HookKind.Anchor : endType = HookKind.Split
        EndTypes(Pline(-50, 20, 0, 0, 1000, 0, 1200, 50), startType, endType, reversed)
        Assert.Equal({HookKind.Anchor, HookKind.None}, {startType, endType})
        Assert.False(EndTypes(Pline(0, 0, 10, 10, 20, 0), startType, endType, reversed))
    End Sub

    <Fact>
    Public Sub BarTextsGiveCountSizeAndUnits()
        Dim count As Integer
        Dim size, spacing As Double
        Dim metric As Boolean
        Callbacks.RebarHelpers.ParseRebarText("3#5", count, size, spacing, metric)
        Assert.Equal({3.0, 5, 0}, {count, size, spacing})
        Assert.False(metric)
        Callbacks.RebarHelpers.ParseRebarText("2N16", count, size, spacing, metric)
        Assert.Equal({2.0, 16}, {count, size})
        Assert.True(metric)
        Callbacks.RebarHelpers.ParseRebarText("12", count, size, spacing, metric)
        Assert.Equal({0.0, 0}, {count, size})
    End Sub

    ''' <summary>
    ''' A bar of a group (no neighbours to look up), with plain ends unless given.
    ''' </summary>
    Private Shared Function GroupBar(startX As Double, endX As Double, Optional y As Double = 0, Optional above As Boolean = True) As BeamRebar
        Dim bar As New BeamRebar(Nothing, New Point3d(startX, y, 0), New Point3d(endX, y, 0), above)
        SetPrivate(bar, "FlagIsGroup", True)
        bar.StartHookType = HookKind.None
        bar.EndHookType = HookKind.None
        Return bar
    End Function

    <Fact>
    Public Sub LongBarsAreSplitIntoEqualPiecesUnderTheStockLength()
        Dim bar As BeamRebar = GroupBar(0, 2000)
        bar.SplitToMaxLength()
        Assert.Equal({666.667, 1333.333}, bar.SplitPositions.Select(Function(x) Math.Round(x, 3)))
        bar = GroupBar(0, 2000)
        bar.SplitPositions.Add(1000)
        bar.SplitToMaxLength()
        Assert.Equal({525.714, 1000, 1525.714}, bar.SplitPositions.Select(Function(x) Math.Round(x, 3)))
    End Sub

    <Fact>
    Public Sub BreakingCutsFromTheRightAndAlternatesTheLapOffset()
        Dim bar As BeamRebar = GroupBar(0, 2000)
        bar.SplitPositions.AddRange({500, 1500})
        Dim pieces As New List(Of BeamRebar)
        bar.Break(pieces)
        Assert.Equal({1500.0, 500}, pieces.Select(Function(p) p.StartPoint.X))
        Assert.Equal({2000.0, 1500}, pieces.Select(Function(p) p.EndPoint.X))
        Assert.Equal(500.0, bar.EndPoint.X)
        Assert.Equal({False, True, False}, {bar.IsSecondHalf, pieces(1).IsSecondHalf, pieces(0).IsSecondHalf})
        Assert.Equal({HookKind.Split, HookKind.Split, HookKind.None}, {bar.EndHookType, pieces(1).StartHookType, pieces(0).EndHookType})
        bar.SplitPositions.Clear()
        bar.SplitPositions.Add(3000)
        Assert.ThrowsAny(Of Exception)(Sub() bar.Break(pieces))
    End Sub

    <Fact>
    Public Sub HooksAreFoundWhereTheBarPassesTheSectionFace()
        Dim section As New BeamSection With {.LeftTop = 500, .RightTop = 500}
        Dim bar As BeamRebar = GroupBar(0, 1000, 520)
        bar.StartSection = section : bar.EndSection = section
        bar.AutodetectHooks()
        Assert.Equal({HookKind.Standard90, HookKind.Standard90}, {bar.StartHookType, bar.EndHookType})
        bar = GroupBar(0, 1000, 480)
        bar.StartSection = section : bar.EndSection = New BeamSection
        bar.AutodetectHooks()
        Assert.Equal({HookKind.Anchor, HookKind.Standard90}, {bar.StartHookType, bar.EndHookType})
        bar = GroupBar(0, 1000, -20, False)
        bar.StartSection = section : bar.EndSection = section
        bar.AutodetectHooks()
        Assert.Equal({HookKind.Standard90, HookKind.Standard90}, {bar.StartHookType, bar.EndHookType})
    End Sub

    <Fact>
    Public Sub EndLengthsByEndType()
        Dim bar As BeamRebar = GroupBar(0, 1000)
        Dim fixedAnchor As infoAnchor = Bare(Of infoAnchor)()
        fixedAnchor.Size = 30 : fixedAnchor.IsFixed = True
        Dim plainAnchor As infoAnchor = Bare(Of infoAnchor)()
        plainAnchor.Size = 50
        ' With no rebar the bar counts as an imperial #4.
        Assert.Equal(0.0, CallPrivate(bar, "GetLengthEnds", HookKind.None, Nothing, Nothing))
        Assert.Equal(6.0, CallPrivate(bar, "GetLengthEnds", HookKind.Standard90, Nothing, Nothing))
        Assert.Equal(8.0, CallPrivate(bar, "GetLengthEnds", HookKind.Anchor, Nothing, Nothing))
        Assert.Equal(12.0, CallPrivate(bar, "GetLengthEnds", HookKind.Anchor, fixedAnchor, Nothing))
        Assert.Equal(50.0, CallPrivate(bar, "GetLengthEnds", HookKind.Anchor, plainAnchor, Nothing))
        Assert.Equal(20, CallPrivate(bar, "GetLengthEnds", HookKind.Split, Nothing, Nothing))
        Commons.Settings_Imperial = False
        Assert.Equal(8 * 25.4, CallPrivate(bar, "GetLengthEnds", HookKind.Anchor, Nothing, Nothing), 6)
        Assert.Equal(400, CallPrivate(bar, "GetLengthEnds", HookKind.Split, Nothing, Nothing))
    End Sub

    <Fact>
    Public Sub DefinedAnchorOnTheBarLevelTakesTheNearerEnd()
        Dim nearEnd As infoAnchor = Bare(Of infoAnchor)()
        nearEnd.Position = New Point3d(990, 0, 0)
        Dim otherLevel As infoAnchor = Bare(Of infoAnchor)()
        otherLevel.Position = New Point3d(10, 300, 0)
        Dim bar As BeamRebar = GroupBar(0, 1000)
        bar.FindSupportPoints(New List(Of Point3d), New List(Of infoAnchor) From {nearEnd, otherLevel})
        Assert.Equal({HookKind.None, HookKind.Anchor}, {bar.StartHookType, bar.EndHookType})
        Assert.Equal({Nothing, nearEnd}, {bar.StartAnchor, bar.EndAnchor})
        Assert.Equal(990.0, bar.EndPoint.X)
    End Sub

    <Fact>
    Public Sub OutlineIsReadIntoSectionsWithTheirHeights()
        ' A step down at X=1000, and a pier face at X=1000.005 that merges into that section.
        Dim detailing As BeamDetailing = Bare(Of BeamDetailing)()
        Dim pier As infoPier = Bare(Of infoPier)()
        Dim sections As New List(Of BeamSection) From {New BeamSection With {.StartX = 1000.005, .StartPier = pier}}
        SetPrivate(detailing, "BeamSections", sections)
        Dim top As New List(Of Object), bottom As New List(Of Object)
        CallPrivate(detailing, "CaptureRebarsFromOutline", Pline(0, 0, 2000, 0, 2000, 500, 1000, 500, 1000, 600, 0, 600), top, bottom)
        CallPrivate(detailing, "SetSectionHeights", top, bottom)
        Assert.Equal({600.0, 500}, top.Select(Function(s) CType(s(0), Point3d).Y))
        Assert.Equal({2000.0}, bottom.Select(Function(s) CType(s(1), Point3d).X))
        Assert.Equal({0.0, 1000, 2000}, sections.Select(Function(s) Math.Round(s.StartX, 2)))
        Assert.Same(pier, sections(1).StartPier)
        Assert.Equal(0.0, sections(1).LeftBottom)
        Assert.Equal({600.0, 500, 600}, {CDbl(sections(1).LeftHeight), CDbl(sections(1).RightHeight), CDbl(sections(0).RightHeight)})
    End Sub

    <Fact>
    Public Sub TiesArePlacedEverySpacingWithAnExtraOneBeforeAWideEnd()
        Dim db As Database = OpenDrawing()
        Dim tie As BeamTie = Bare(Of BeamTie)()
        tie.LeftSection = New BeamSection With {.RightTop = 500}
        tie.RightSection = New BeamSection With {.RightTop = 500, .RightBottom = 0}
        Dim sectionInfo As infoSection = Bare(Of infoSection)()
        sectionInfo.StartOffset = 40 : sectionInfo.EndOffset = 40
        SetPrivate(tie, "SectionInfo", sectionInfo)
        BeamCallout.Collected.Clear()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim drawing As New JTBW_AutoCAD.AcadDrawing(db, tr)
            SetPrivate(tie, "TieBlock", New JTBW_AutoCAD.AcadBlock(drawing.CurSpace(OpenMode.ForWrite), drawing))
            tie.pDrawThis(0, 30, 10, 12, "#4", "bend")
            Assert.Equal(2, BeamCallout.Collected.Single.LeaderPoints.Count)
            tie.pDrawThis(100, 195, 10, 12, "#4", "bend", Additional:=True)
            tr.Commit()
        End Using
        Dim tieXs As IEnumerable(Of Double) = AcadStub.HostDrawing.ToText(db).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Where(Function(line) line.StartsWith("LINE|")).Select(Function(line) Double.Parse(line.Split("|"c)(4).Split(","c)(0), Globalization.CultureInfo.InvariantCulture))
        Assert.Equal({0.0, 10, 20, 30, 100, 110, 120, 130, 140, 150, 160, 170, 180, 190, 197.5}, tieXs)
    End Sub

    <Fact>
    Public Sub DrawnTieRunKeepsTheMetricSymbolOfItsTie()
        Dim db As Database = OpenDrawing()
        Dim tie As BeamTie = Bare(Of BeamTie)()
        tie.LeftSection = New BeamSection With {.StartX = 0, .RightTop = 500}
        tie.RightSection = New BeamSection With {.StartX = 1000, .LeftTop = 500, .RightTop = 500}
        Dim sectionInfo As infoSection = Bare(Of infoSection)()
        SetPrivate(tie, "SectionInfo", sectionInfo)
        Dim tieInfo As infoTie = Bare(Of infoTie)()
        tieInfo.Diameter = 12 : tieInfo.IsMetric = True : tieInfo.Spacing = 100 : tieInfo.Mark = "X"
        SetPrivate(tie, "TieInfo", tieInfo)
        BeamCallout.Collected.Clear()
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            tie.DrawThis(New JTBW_AutoCAD.AcadDrawing(db, tr))
        End Using
        BeamTie.TieShapeNAError = False
        Assert.Contains("N12", CStr(GetPrivate(BeamCallout.Collected.Single, "NoteText")))
    End Sub
End Class
