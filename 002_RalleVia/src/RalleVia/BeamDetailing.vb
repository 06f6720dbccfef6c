' Builds a beam detail from an outline polyline and block inputs for piers, ties, rebars,
' sections, breaks and anchors, then draws it into the current AutoCAD space. The constructor
' walks the outline. Horizontal edges become top and bottom rebar segments, vertical edges and
' pier faces become BeamSection boundaries, and each boundary gets the top and bottom Y on either
' side. Those segments then become BeamRebar objects linked to their start and end boundaries.
' DraftAll draws span lines and rebars, with split positions placed at mid-span or over piers.
' CloneAndDraw splits rebars, builds ties, copies the piers and outline along with everything
' drawn, and shifts the copies by a vector; both drawing paths rely on what the constructor built.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports App.Resources
Imports Callbacks
Imports JTBW_AutoCAD
Imports CyriRa.Commons
Imports Toolbox.Commons4
Namespace RalleVia
Public Class BeamDetailing
    ''' <summary>
    ''' Outline polyline of the beam; CloneAndDraw appends a clone of it to the current space.
    ''' </summary>
    Dim Beam As Polyline
    Friend TopRebars As New List(Of infoRebar)
    Friend BottomRebars As New List(Of infoRebar)
    Friend Ties As New List(Of infoTie)
    Friend Piers As New List(Of infoPier)
    Friend Sections As New List(Of infoSection)
    ''' <summary>
    ''' Boundaries along the beam: one at each pier face and one at each vertical outline edge.
    ''' After SetSectionHeights they are merged by X within 0.01 and sorted by StartX, and the
    ''' pairwise walks in ComputeSplitPositions, DraftAll and ListBeamTies depend on that order.
    ''' </summary>
    Dim BeamSections As New List(Of BeamSection)

    Friend TopBeamRebars As New List(Of BeamRebar)
    Friend BottomBeamRebars As New List(Of BeamRebar)
    Friend BeamTies As New List(Of BeamTie)
    Friend MiddleRebars As New List(Of infoRebar)

    ''' <summary>
    ''' BeamRebar objects built from the draft polylines on the down layers; a polyline whose
    ''' BeamRebar fails to build is skipped in the constructor.
    ''' </summary>
    Dim DraftBeamRebars As New List(Of BeamRebar)
    Dim iDwg As AcadDrawing
    ''' <summary>
    ''' Starts as the outline's extents and is widened by each pier's extents, so the span lines and
    ''' the callout X use the combined extent.
    ''' </summary>
    Dim BeamExtents3D As Extents3d
    ''' <summary>
    ''' Filled by ComputeSplitPositions with mid-span X values, taken between a pier's right face
    ''' and the next pier's left face; used to split top rebars.
    ''' </summary>
    Dim DesignBreaks As List(Of Double)
    ''' <summary>
    ''' Filled by ComputeSplitPositions with the X midway across each pier; used to split bottom
    ''' rebars.
    ''' </summary>
    Dim ExistingBreaks As List(Of Double)
    ''' <summary>
    ''' Top segments stored as two-point arrays {left, right}, sorted by left X and joined where
    ''' they touch.
    ''' </summary>
    Dim TopRebars_ACAD As New List(Of Object)
    Dim BotRebars_ACAD As New List(Of Object)
    Dim BreakInputPoints As New List(Of Point3d)
    Dim AnchorPoints As New List(Of infoAnchor)
    Dim Rebars_Up_DesignBeams As List(Of Polyline)
    Dim Rebars_Down_DesignBeams As List(Of Polyline)

    Public Sub New(pline As Polyline, pierInputs As List(Of AcadBlockReference), tieInputs As List(Of AcadBlockReference), rebarInputs As List(Of AcadBlockReference), sectionInputs As List(Of AcadBlockReference), breakInputs As List(Of AcadBlockReference), anchorInputs As List(Of AcadBlockReference), draftrebars As List(Of Polyline), ByVal iDwg As AcadDrawing)
        Me.iDwg = iDwg

        Rebars_Up_DesignBeams = New List(Of Polyline)
        Rebars_Down_DesignBeams = New List(Of Polyline)

        ' Polylines on either of the two down layers, compared upper-cased, feed DraftBeamRebars;
        ' any other layer goes to the up list that SplitBeamRebars uses.
        For Each p In draftrebars
            Select Case p.Layer.ToUpper
                Case LazyStringTable.GetString23(), LazyStringTable.GetString24()
                    Rebars_Down_DesignBeams.Add(p)
                Case Else
                    Rebars_Up_DesignBeams.Add(p)
            End Select
        Next

        Beam = pline
        BeamExtents3D = pline.GeometricExtents
        ' These points are taken before the pier extents are added below, so rebar blocks are
        ' classified against the outline alone.
        Dim outlineMax As Point3d = BeamExtents3D.MaxPoint
        Dim outlineMin As Point3d = BeamExtents3D.MinPoint

        For Each breakInput In breakInputs
            BreakInputPoints.Add(breakInput.BlockReference.Position)
        Next
        For Each anchorInput In anchorInputs
            AnchorPoints.Add(New infoAnchor(anchorInput))
        Next
        ' Each pier gives two boundaries. Its left face (X minus half the width) ends a span and
        ' is marked by EndPier; its right face starts the next span and is marked by StartPier. A
        ' pier at X 1000 with width 300 gives boundaries at 850 and 1150.
        For Each pierInput In pierInputs
            BeamExtents3D.AddExtents(pierInput.BlockReference.GeometricExtents)
            Dim pier As New infoPier(pierInput)
            Piers.Add(pier)
            Dim leftFace As New BeamSection
            leftFace.StartX = pier.Position.X - pier.Width / 2
            leftFace.EndPier = pier
            BeamSections.Add(leftFace)
            Dim rightFace As New BeamSection
            rightFace.StartX = pier.Position.X + pier.Width / 2
            rightFace.StartPier = pier
            BeamSections.Add(rightFace)

        Next

        For Each sectionInput In sectionInputs

            Sections.Add(New infoSection(sectionInput))
        Next
        For Each tieinput In tieInputs
            Ties.Add(New infoTie(tieinput))
        Next
        ' A rebar block above the outline's top goes to TopRebars and one below its bottom goes to
        ' BottomRebars. One within its height goes to MiddleRebars, which BreakAndSortExtraRebars
        ' uses.
        For Each rebarinput In rebarInputs
            Dim info As New infoRebar(rebarinput)
            If rebarinput.BlockReference.Position.Y > outlineMax.Y Then
                TopRebars.Add(info)
            ElseIf rebarinput.BlockReference.Position.Y < outlineMin.Y Then
                BottomRebars.Add(info)
            Else
                MiddleRebars.Add(info)
            End If
        Next

        ' Order matters here. Outline capture adds the vertical-edge boundaries, SetSectionHeights
        ' then merges and sorts all boundaries, and only after that can BuildFullBeamRebars match
        ' segment ends to boundaries.
        CaptureRebarsFromOutline(pline, TopRebars_ACAD, BotRebars_ACAD)

        SetSectionHeights(TopRebars_ACAD, BotRebars_ACAD)

        BuildFullBeamRebars(TopRebars_ACAD, TopBeamRebars)
        BuildFullBeamRebars(BotRebars_ACAD, BottomBeamRebars)

        For Each draftPline In Rebars_Down_DesignBeams
            Try
                DraftBeamRebars.Add(New BeamRebar(Me, draftPline))
            Catch ex As Exception
            End Try

        Next

        ' Sorting happens before AttachRebarSections, which hands these lists to each BeamRebar.
        Sections.Sort(Function(a, b) RebarHelpers.CompareLateBound(a, b))
        TopRebars.Sort(Function(a, b) RebarHelpers.CompareLateBound(a, b))
        BottomRebars.Sort(Function(a, b) RebarHelpers.CompareLateBound(a, b))
        Ties.Sort(Function(a, b) RebarHelpers.CompareLateBound(a, b))

        AttachRebarSections()

        ' Checks the first boundary after sorting. A summed left and right height above 200 in
        ' imperial units, or below 50 otherwise, only raises a message, and construction
        ' continues.
        If BeamSections.Count > 0 Then
            Dim firstSection As BeamSection = BeamSections(0)
            If Settings_Imperial And firstSection.RightHeight + firstSection.LeftHeight > 200 OrElse Not Settings_Imperial And firstSection.RightHeight + firstSection.LeftHeight < 50 Then
                MessageBoxShow("The height from pier to first web rebar exceed 200mm, check for inconsistency and redraw the pier.")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Top beam rebars receive the top rebar blocks and bottom beam rebars the bottom ones, each
    ''' along with the shared section blocks; it runs after those lists are sorted.
    ''' </summary>
    Friend Sub AttachRebarSections()
        For Each rebar In TopBeamRebars
            rebar.InitializeFromSources(TopRebars, Sections)
        Next
        For Each rebar In BottomBeamRebars
            rebar.InitializeFromSources(BottomRebars, Sections)
        Next

    End Sub


    ''' <summary>
    ''' For each draft rebar, gathers the overlapping middle rebar blocks, finds supports from the
    ''' break points and anchors, and breaks it. New pieces go into a separate list and are appended
    ''' after the loop, because adding to DraftBeamRebars while enumerating it would throw. The list
    ''' is then re-sorted so the pieces sit among the rest.
    ''' </summary>
    Friend Sub BreakAndSortExtraRebars()
        Dim pieces As New List(Of BeamRebar)
        For Each rebar In DraftBeamRebars
            rebar.AddOverlappingRebar(MiddleRebars)
            rebar.FindSupportPoints(BreakInputPoints, AnchorPoints, Nothing)
            rebar.Break(pieces)
        Next
        For Each rebar In pieces
            DraftBeamRebars.Add(rebar)
        Next
        DraftBeamRebars.Sort(Function(a As Object, b As Object) RebarHelpers.CompareLateBound(a, b))
    End Sub


    ''' <summary>
    ''' Follows the same pattern as BreakAndSortExtraRebars, for the top and bottom rebars taken
    ''' from the outline; CloneAndDraw calls it before building ties.
    ''' </summary>
    Friend Sub SplitBeamRebars()
        Dim pieces As New List(Of BeamRebar)
        For Each rebar In TopBeamRebars
            rebar.AttachToPolylines(BreakInputPoints, AnchorPoints, Rebars_Up_DesignBeams)
            rebar.Break(pieces)
        Next
        For Each rebar In pieces
            TopBeamRebars.Add(rebar)
        Next
        TopBeamRebars.Sort(Function(a As Object, b As Object) RebarHelpers.CompareLateBound(a, b))
        Dim bottomPieces As New List(Of BeamRebar)
        For Each rebar In BottomBeamRebars
            rebar.AttachToPolylines(BreakInputPoints, AnchorPoints, Rebars_Up_DesignBeams)
            rebar.Break(bottomPieces)
        Next
        For Each rebar In bottomPieces
            BottomBeamRebars.Add(rebar)
        Next
        BottomBeamRebars.Sort(Function(a As Object, b As Object) RebarHelpers.CompareLateBound(a, b))
    End Sub

    ''' <summary>
    ''' Splits the closed outline into horizontal edges, which become rebar segments, and vertical
    ''' edges, which become boundaries. Each horizontal edge is then labelled top or bottom by
    ''' pairing it with an edge that overlaps it in X. For a rectangle from (0,0) to (1000,400), the
    ''' edges at Y 400 and Y 0 overlap: the first is marked top, the second bottom, and boundaries
    ''' are added at X 0 and 1000.
    ''' </summary>
    Private Sub CaptureRebarsFromOutline(ByVal outline As Polyline, ByRef rebars_top As List(Of Object), ByRef rebars_bot As List(Of Object))
        Dim previous As Point3d
        Dim rebarPositions As New List(Of Object)
        ' previous starts at the last vertex, so the closing edge from the last vertex to the first
        ' is also examined.
        For k = 0 To outline.NumberOfVertices - 1
            Dim p As Point3d
            If k = 0 Then
                'PREV POINT 
                previous = outline.GetPoint3dAt(outline.NumberOfVertices - 1)
            End If
            'NEXT POINT
            p = outline.GetPoint3dAt(k)
            ' Edges are compared with a 0.01 tolerance. A horizontal edge is stored left to right
            ' whatever the polyline's direction, and a zero-length edge is dropped. Sloped edges
            ' add nothing.
            If EqualX(previous.Y, p.Y, 0.01) Then
                If Not EqualX(previous.X, p.X, 0.01) Then
                    If previous.X < p.X Then
                        rebarPositions.Add(New Point3d() {previous, p})
                    Else
                        rebarPositions.Add(New Point3d() {p, previous})
                    End If
                End If
            Else
                If (EqualX(previous.X, p.X, 0.01)) Then
                    Dim boundary As New BeamSection
                    boundary.StartX = previous.X
                    BeamSections.Add(boundary)
                End If
            End If
            previous = p

        Next
        For k = 0 To rebarPositions.Count - 1
            Dim Point1 As Point3d = rebarPositions(k)(0)
            Dim Point2 As Point3d = rebarPositions(k)(1)
            ' An entry that already carries its side flag (three elements) is not compared again.
            If Not rebarPositions(k).Length = 3 Then
                For k2 = 0 To rebarPositions.Count - 1
                    If k <> k2 Then
                        Dim otherPoint1 As Point3d = rebarPositions(k2)(0)
                        Dim otherPoint2 As Point3d = rebarPositions(k2)(1)
                        ' When two segments overlap in X, the one with the greater left-end Y is
                        ' flagged top and its partner bottom. Both entries are replaced in place
                        ' by three-element arrays, so list positions do not shift.
                        If (HorzOverlap(Point1, Point2, otherPoint1, otherPoint2)) Then
                            Dim selfabove As Boolean = (Point1.Y > otherPoint1.Y)
                            rebarPositions.RemoveAt(k)
                            rebarPositions.Insert(k, New Object() {Point1, Point2, selfabove})
                            rebarPositions.RemoveAt(k2)
                            rebarPositions.Insert(k2, New Object() {otherPoint1, otherPoint2, Not selfabove})
                        End If
                    End If
                Next
            End If
        Next
        ' The third element is the side flag set above.
        For Each position In rebarPositions
            If CBool(position(2)) Then
                rebars_top.Add(New Object() {position(0), position(1)})
            Else
                rebars_bot.Add(New Object() {position(0), position(1)})
            End If
        Next
        ' The lists are sorted by left X so that JoinSegments only has to compare neighbours.
        rebars_top.Sort(Function(a, b) CompareRebars(a, b))
        rebars_bot.Sort(Function(a, b) CompareRebars(a, b))
        ' Joining runs after sorting, so chained segments at the same height become one rebar run.
        JoinSegments(rebars_top)
        JoinSegments(rebars_bot)
    End Sub
    ''' <summary>
    ''' topY gets the Y of the first top segment spanning the given X, and bottomY the Y of the
    ''' first bottom one. When no segment spans it, that ByRef value keeps what the caller passed.
    ''' Exit For leaves only the inner loop.
    ''' </summary>
    Friend Sub FindSurfaceY(ByVal distfromStart As Double, ByRef topY As Double, ByRef bottomY As Double)
        ' index is 0 while scanning the top list and 1 for the bottom list.
        Dim index As Integer = 0
        For Each segments In New List(Of Object)() {TopRebars_ACAD, BotRebars_ACAD}
            For Each segment In segments
                Dim Left As Point3d = segment(0)
                Dim Right As Point3d = segment(1)
                If Left.X <= distfromStart AndAlso distfromStart <= Right.X Then
                    If index = 0 Then
                        topY = Left.Y
                    Else
                        bottomY = Left.Y
                    End If
                    Exit For
                End If
            Next
            index += 1
        Next
    End Sub

    ''' <summary>
    ''' Repeats a scan of neighbours until no pair joins. When one segment's right end meets the
    ''' next one's left end within 0.01 in X and Y, both are replaced by one segment from the
    ''' first's left end to the second's right end, and the scan restarts. (0,0)-(300,0) followed by
    ''' (300,0)-(800,0) becomes (0,0)-(800,0).
    ''' </summary>
    Private Sub JoinSegments(ByVal PositionData As List(Of Object))
        Do
            Dim joined As Boolean = False
            For k = 0 To PositionData.Count - 2
                Dim point1 As Point3d = PositionData(k)(0)
                Dim point2 As Point3d = PositionData(k)(1)
                Dim otherPoint1 As Point3d = PositionData(k + 1)(0)
                Dim otherPoint2 As Point3d = PositionData(k + 1)(1)
                If EqualX(point2.X, otherPoint1.X, 0.01) And EqualX(point2.Y, otherPoint1.Y, 0.01) Then
                    PositionData.RemoveAt(k + 1)
                    PositionData.RemoveAt(k)
                    PositionData.Insert(k, New Point3d() {point1, otherPoint2})
                    joined = True
                    Exit For
                End If
            Next
            If Not joined Then
                Exit Do
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Orders segments by the X of their left end only; equal X returns 0.
    ''' </summary>
    Private Function CompareRebars(ByVal p1 As Object, ByVal p2 As Object) As Integer
        Dim Point1 As Point3d = p1(0)
        Dim otherPoint1 As Point3d = p2(0)

        If Point1.X < otherPoint1.X Then
            Return -1
        ElseIf Point1.X > otherPoint1.X Then
            Return 1
        End If
        Return 0
    End Function
    ''' <summary>
    ''' Merges boundaries that share an X, then sorts them by StartX and records the top and bottom
    ''' Y just left and right of each boundary.
    ''' </summary>
    Private Sub SetSectionHeights(ByVal rebars_top As List(Of Object), ByVal rebars_bot As List(Of Object))
        ' Grouping is given an equality test on StartX within 0.01, so a pier face lying on a
        ' vertical outline edge yields one boundary. That boundary takes any StartPier and EndPier
        ' found in its group.
        Dim groups = Grouping(BeamSections, Function(a As BeamSection, b As BeamSection) EqualX(a.StartX, b.StartX, 0.01))
        BeamSections.Clear()
        For Each grouped As List(Of Object) In groups
            Dim PierStart As infoPier = Nothing
            Dim PierEnd As infoPier = Nothing
            Dim first As BeamSection = grouped(0)
            BeamSections.Add(first)
            For Each member As BeamSection In grouped
                If member.StartPier IsNot Nothing Then
                    PierStart = member.StartPier
                End If
                If member.EndPier IsNot Nothing Then
                    PierEnd = member.EndPier
                End If
            Next
            first.StartPier = PierStart
            first.EndPier = PierEnd
        Next
        BeamSections.Sort(Function(a, b)
                              If a.StartX > b.StartX Then
                                  Return 1
                              ElseIf a.StartX < b.StartX Then
                                  Return -1
                              Else
                                  Return 0
                              End If
                          End Function)
        ' The right side takes the first segment, in left-to-right order, whose right end lies
        ' more than 0.1 past the boundary. The list is then reversed to find, from the right, the
        ' first segment whose left end lies more than 0.1 before the boundary, and reversed back
        ' so later boundaries see the sorted order. With top segments 0..500 at Y 400 and
        ' 500..1200 at Y 600, a boundary at 500 gets LeftTop 400 and RightTop 600.
        For Each boundary In BeamSections
            Dim topLeft As Object = Nothing
            Dim topRight As Object = Nothing
            Dim botLeft As Object = Nothing
            Dim botRight As Object = Nothing
            For Each tops In rebars_top
                Dim Point2TOP As Point3d = tops(1)
                If Point2TOP.X - 0.1 > boundary.StartX Then
                    topRight = tops
                    Exit For
                End If
            Next
            rebars_top.Reverse()
            For Each tops In rebars_top
                Dim Point1TOP As Point3d = tops(0)
                If Point1TOP.X + 0.1 < boundary.StartX Then
                    topLeft = tops
                    Exit For
                End If
            Next
            rebars_top.Reverse()
            For Each bots In rebars_bot
                Dim Point2BOT As Point3d = bots(1)
                If Point2BOT.X - 0.1 > boundary.StartX Then
                    botRight = bots
                    Exit For
                End If
            Next
            rebars_bot.Reverse()
            For Each bots In rebars_bot
                Dim Point1BOT As Point3d = bots(0)
                If Point1BOT.X + 0.1 < boundary.StartX Then
                    botLeft = bots
                    Exit For
                End If
            Next
            rebars_bot.Reverse()
            ' At the beam's ends no segment lies on the outer side, so indexing Nothing throws and
            ' that side keeps its earlier values. An assignment already made before the throw
            ' stays.
            Try
                boundary.LeftTop = topLeft(0).Y
                boundary.LeftBottom = botLeft(0).Y
            Catch ex As Exception
            End Try
            Try
                boundary.RightTop = topRight(0).Y
                boundary.RightBottom = botRight(0).Y
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Turns each segment into a BeamRebar, marked top when the target list is TopBeamRebars
    ''' itself, and links its ends to boundaries at the same X within 0.01. Because boundaries are
    ''' sorted by X, the start match comes first and the loop stops at the end match. A segment end
    ''' with no boundary raises error 2411, which ends construction.
    ''' </summary>
    Private Sub BuildFullBeamRebars(ByVal segments As List(Of Object), ByVal beamRebars As List(Of BeamRebar))
        For Each segment In segments
            Dim Point1 As Point3d = segment(0)
            Dim Point2 As Point3d = segment(1)
            Dim rebar As New BeamRebar(Me, Point1, Point2, beamRebars Is TopBeamRebars)
            For Each boundary In BeamSections
                If EqualX(boundary.StartX, rebar.StartPoint.X, 0.01) Then
                    rebar.StartSection = boundary
                ElseIf EqualX(boundary.StartX, rebar.EndPoint.X, 0.01) Then
                    rebar.EndSection = boundary
                    Exit For
                End If
            Next
            If rebar.StartSection Is Nothing OrElse rebar.EndSection Is Nothing Then
                Err.Raise(2411, Nothing, LazyStringTable.GetString28(), Nothing, Nothing)
            End If
            rebar.AutodetectHooks()
            beamRebars.Add(rebar)
        Next
    End Sub
    ''' <summary>
    ''' Adds the two layers this module draws on when the drawing lacks them, the first with ACI
    ''' color 6 and the second with ACI color 4. Each new record is registered with the drawing's
    ''' transaction.
    ''' </summary>
    Friend Shared Sub EnsureLayers(ByVal dwg As AcadDrawing)
        Dim acLyrTbl As LayerTable
        acLyrTbl = dwg.Layers(OpenMode.ForWrite)
        If Not acLyrTbl.Has(LazyStringTable.GetString29()) Then
            Dim acLyrTblRec As New LayerTableRecord()
            Dim acColor As Autodesk.AutoCAD.Colors.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 6)

            ' Assign the layer name and color
            acLyrTblRec.Name = LazyStringTable.GetString29()
            acLyrTblRec.Color = acColor

            ' Add the layer to the layer table
            acLyrTbl.Add(acLyrTblRec)
            dwg.Transaction.AddNewlyCreatedDBObject(acLyrTblRec, True)
        End If
        If Not dwg.Layers(OpenMode.ForRead).Has(LazyStringTable.GetString30()) Then
            Dim acLyrTblRec As New LayerTableRecord()
            Dim acColor As Autodesk.AutoCAD.Colors.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 4)

            ' Assign the layer name and color
            acLyrTblRec.Name = LazyStringTable.GetString30()
            acLyrTblRec.Color = acColor

            ' Add the layer to the layer table
            acLyrTbl.Add(acLyrTblRec)
            dwg.Transaction.AddNewlyCreatedDBObject(acLyrTblRec, True)
        End If
    End Sub
    ''' <summary>
    ''' Pairs adjacent boundaries. A pier's left face followed by its right face gives a break
    ''' midway across the pier (ExistingBreaks); a pier's right face followed by the next pier's
    ''' left face gives a mid-span break (DesignBreaks). The flags are declared inside the loop
    ''' without an initializer, so VB keeps their values between iterations: once a boundary with a
    ''' start pier has been seen, every later pair is examined.
    ''' </summary>
    Private Sub ComputeSplitPositions()
        'set section subsets
        Dim leftS, rightS As BeamSection
        Dim j As Integer = 0
        ExistingBreaks = New List(Of Double)
        DesignBreaks = New List(Of Double)

        For j = 0 To BeamSections.Count - 2
            leftS = BeamSections(j)
            rightS = BeamSections(j + 1)
            Dim ifoundSectionLeft As Boolean
            Dim ifoundSectionRight As Boolean
            Dim k As Integer
            If leftS.StartPier IsNot Nothing Then
                ifoundSectionLeft = True
            End If
            For k = j + 1 To BeamSections.Count - 1
                If BeamSections(k).EndPier IsNot Nothing Then
                    ifoundSectionRight = True
                End If
            Next
            If ifoundSectionLeft Then
                If leftS.EndPier IsNot Nothing And rightS.StartPier IsNot Nothing Then
                    ExistingBreaks.Add(leftS.StartX * 0.5 + rightS.StartX * 0.5)
                ElseIf leftS.StartPier IsNot Nothing And rightS.EndPier IsNot Nothing Then
                    DesignBreaks.Add(leftS.StartX * 0.5 + rightS.StartX * 0.5)
                Else
                    If ifoundSectionLeft And ifoundSectionRight Then
                    End If
                End If
            End If
        Next

        ' Top rebars split at mid-span breaks and bottom rebars split over piers. A break is kept
        ' only if it lies at least 80 past the last accepted split (or the rebar start) and at
        ' least 80 before the rebar end. A top rebar from 0 to 500 with breaks 100, 150 and 400
        ' keeps 100, skips 150 (only 50 past 100) and keeps 400.
        For Each rebar In TopBeamRebars
            Dim currpos As Double = rebar.StartPoint.X
            For Each breakX As Double In DesignBreaks
                If breakX - rebar.StartPoint.X > 12 AndAlso rebar.EndPoint.X - breakX > 12 AndAlso breakX - currpos >= 80 AndAlso rebar.EndPoint.X - breakX >= 80 Then
                    rebar.SplitPositions.Add(breakX)
                    currpos = breakX
                End If
            Next
        Next
        For Each rebar In BottomBeamRebars
            Dim currpos As Double = rebar.StartPoint.X
            For Each breakX As Double In ExistingBreaks
                If breakX - rebar.StartPoint.X > 12 AndAlso rebar.EndPoint.X - breakX > 12 AndAlso breakX - currpos >= 80 AndAlso rebar.EndPoint.X - breakX >= 80 Then
                    rebar.SplitPositions.Add(breakX)
                    currpos = breakX
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Draws span lines with end ticks below the beam, then each rebar's draft, with split
    ''' positions computed first. The span line sits half the combined beam height below the beam's
    ''' lowest point.
    ''' </summary>
    Friend Sub DraftAll(ByVal iDwg As AcadDrawing)
        Me.iDwg = iDwg
        EnsureLayers(Me.iDwg)
        Dim space As AcadBlock = New AcadBlock(Me.iDwg.CurSpace(OpenMode.ForRead), Me.iDwg)

        Dim height As Double = BeamExtents3D.MaxPoint.Y - BeamExtents3D.MinPoint.Y
        Dim spanLineY As Double = BeamExtents3D.MinPoint.Y - height * 0.5
        Dim c As Integer = 0
        For c = 0 To BeamSections.Count - 2
            Dim leftBoundary As BeamSection = BeamSections(c)
            Dim rightBoundary As BeamSection = BeamSections(c + 1)
            ' Pairs that straddle a pier draw nothing. Every other pair gets a horizontal line
            ' between the two boundary X values and a vertical tick at each end, reaching tick
            ' units above and below the line.
            If leftBoundary.EndPier IsNot Nothing And rightBoundary.StartPier IsNot Nothing Then
            Else
                Dim tick As Double
                If Settings_Imperial Then
                    tick = 10
                Else
                    tick = 200
                End If
                Dim fromPt As Point3d = New Point3d(leftBoundary.StartX, spanLineY, 0)
                Dim toPt As Point3d = New Point3d(rightBoundary.StartX, spanLineY, 0)
                space.AddLine(fromPt, toPt).Layer = LazyStringTable.GetString29()
                fromPt = New Point3d(leftBoundary.StartX, spanLineY + tick, 0)
                toPt = New Point3d(leftBoundary.StartX, spanLineY - tick, 0)
                space.AddLine(fromPt, toPt).Layer = LazyStringTable.GetString29()
                fromPt = New Point3d(rightBoundary.StartX, spanLineY + tick, 0)
                toPt = New Point3d(rightBoundary.StartX, spanLineY - tick, 0)
                space.AddLine(fromPt, toPt).Layer = LazyStringTable.GetString29()
            End If
        Next

        ComputeSplitPositions()

        For Each t In TopBeamRebars
            t.DraftThis(Me.iDwg)
        Next
        For Each t In BottomBeamRebars
            t.DraftThis(Me.iDwg)
        Next
        For Each t In DraftBeamRebars
            t.DraftThis(Me.iDwg)
        Next

    End Sub

    ''' <summary>
    ''' First removes the boundaries lying inside a pier. From each pier's left face it scans
    ''' forward, collecting every boundary up to the one whose StartPier is the same pier; removal
    ''' waits until after the scan so the list is not changed while enumerated. Each adjacent pair
    ''' that does not straddle a pier then becomes a BeamTie, if the left boundary's right height
    ''' equals the right boundary's left height; otherwise a message is shown and no tie is made.
    ''' </summary>
    Private Sub ListBeamTies()
        Dim leftBoundary As BeamSection = Nothing
        Dim rightBoundary As BeamSection
        Dim tie As BeamTie
        Dim previousTie As BeamTie = Nothing
        Dim insidePiers As New List(Of BeamSection)
        For Each t In BeamSections
            leftBoundary = t
            If leftBoundary.EndPier IsNot Nothing Then
                Dim pastLeft As Boolean = False
                For Each u In BeamSections
                    rightBoundary = u
                    If rightBoundary Is leftBoundary Then
                        pastLeft = True
                    ElseIf pastLeft Then
                        If leftBoundary.EndPier Is rightBoundary.StartPier Then
                            Exit For
                        Else
                            insidePiers.Add(rightBoundary)
                        End If
                    End If
                Next
            End If
        Next

        For Each item In insidePiers
            BeamSections.Remove(item)
        Next

        leftBoundary = Nothing
        For Each t In BeamSections
            rightBoundary = t
            If leftBoundary IsNot Nothing Then
                If leftBoundary.EndPier IsNot Nothing And rightBoundary.StartPier IsNot Nothing Then
                Else
                    If leftBoundary.RightHeight <> rightBoundary.LeftHeight Then
                        MessageBoxShow("there is a mismatch between the height at the end of the section to the height of the start of the next section")
                    Else
                        tie = New BeamTie(Me, leftBoundary, rightBoundary)
                        BeamTies.Add(tie)
                        ' NextTie links each tie to the one created just before it, which lies to
                        ' its left.
                        tie.NextTie = previousTie
                        previousTie = tie
                    End If
                End If
            End If
            leftBoundary = rightBoundary
        Next
    End Sub

    ''' <summary>
    ''' Runs the splitting and tie steps in this order. It then copies the piers and outline into
    ''' the current space and draws rebars, ties, draft rebars and callouts. Finally it moves all of
    ''' these by Vect, leaving the source entities where they are.
    ''' </summary>
    Friend Sub CloneAndDraw(ByVal Vect As Vector3d, ByVal iDwg As AcadDrawing)
        Me.iDwg = iDwg
        Me.iDwg.CurSpace(OpenMode.ForRead).UpgradeOpen()
        EnsureLayers(Me.iDwg)
        BeamCallout.InitializeCallout()
        SplitBeamRebars()
        BreakAndSortExtraRebars()
        ListBeamTies()


        ' Reset before the ties draw, so the message below reflects only this run.
        BeamTie.TieShapeNAError = False
        Dim toMove As New Collection
        Dim ent As Entity = Nothing
        Dim pierIds As New ObjectIdCollection
        For Each pier As infoPier In Piers
            pierIds.Add(pier.Block.ObjectId)
        Next
        Dim mapping As New IdMapping


        ' Deep cloning the pier blocks fills mapping with source-to-copy ids; only the copies that
        ' are entities are gathered for the move.
        Me.iDwg.Database.DeepCloneObjects(pierIds, Me.iDwg.CurSpace(OpenMode.ForRead).ObjectId, mapping, False)

        For Each pair As IdPair In mapping
            ent = TryCast(Me.iDwg.Transaction.GetObject(pair.Value, OpenMode.ForWrite), Entity)
            If Not ent Is Nothing Then
                toMove.Add(ent)
            End If
        Next
        ent = CType(Beam.Clone, Entity)
        Me.iDwg.CurSpace(OpenMode.ForRead).AppendEntity(ent)
        Me.iDwg.Transaction.AddNewlyCreatedDBObject(ent, True)
        toMove.Add(ent)
        ' Counts the current-space entries now; anything appended after this count is new output
        ' and is collected after drawing.
        Dim index As Long = 0
        For Each existing As ObjectId In Me.iDwg.CurSpace(OpenMode.ForRead)
            index += 1
        Next


        ' The top and bottom rebars add what they draw to toMove. The draft rebars get Nothing,
        ' and an error from one is shown without stopping the rest.
        For Each rebar In TopBeamRebars
            rebar.DrawThis(Me.iDwg, toMove)
        Next
        For Each rebar In BottomBeamRebars
            rebar.DrawThis(Me.iDwg, toMove)
        Next

        For Each tie In BeamTies
            tie.DrawThis(Me.iDwg)
        Next

        For Each rebar In DraftBeamRebars
            Try
                rebar.DrawThis(Me.iDwg, Nothing)
            Catch ex As Exception
                MessageBoxShow(ex.Message)
            End Try
        Next

        BeamCallout.CalloutsX = 0.5 * (BeamExtents3D.MaxPoint.X + BeamExtents3D.MinPoint.X)
        BeamCallout.CreateLayer(Me.iDwg)
        If BeamTie.TieShapeNAError Then
            MessageBoxShow("the shape code is not in the tie shapes area. Check the side view to select from shape 1-20 or create a new one.")
        End If
        BeamCallout.InitializeCallout()
        BeamCallout.DrawThis()



        Dim id As ObjectId
        Do
            Try
                ' Walks the space from the saved count onward. The loop ends at the first index
                ' where getting the id or opening the object throws, which happens past the last
                ' entry.
                id = CType(Me.iDwg.CurSpace(OpenMode.ForRead).Cast(Of Object)().ElementAtOrDefault(CInt(index)), ObjectId)
                ent = Me.iDwg.Transaction.GetObject(id, OpenMode.ForWrite)
            Catch ex As Exception
                Exit Do
            End Try
            If Not ent.IsErased Then
                toMove.Add(ent)
            End If
            index += 1
        Loop


        Dim mat As Matrix3d = Matrix3d.Displacement(Vect)
        For Each item As Entity In toMove
            Try
                ' Attribute references and sequence ends are skipped, as they follow the entity
                ' that owns them. Any entity that fails to open or move is ignored.
                If Not item.GetType = GetType(AttributeReference) AndAlso Not item.GetType = GetType(SequenceEnd) Then
                    item.UpgradeOpen()
                    item.TransformBy(mat)
                End If
            Catch ex As Exception
            End Try
        Next

    End Sub
End Class
End Namespace
