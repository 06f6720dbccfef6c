Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports App.Resources
Imports Callbacks
Imports JTBW_AutoCAD
Imports CyriRa.Commons
Imports Toolbox.Commons4
Namespace RalleVia
''' <summary>
''' Builds a reinforcement detail from one beam outline and its block inputs. All sorting, splitting
''' and section matching happens in X, in drawing units, with a tolerance of 0.01 unless stated.
''' </summary>
Public Class BeamDetailing
    Dim Beam As Polyline
    Friend TopRebars As New List(Of infoRebar)
    Friend BottomRebars As New List(Of infoRebar)
    Friend Ties As New List(Of infoTie)
    Friend Piers As New List(Of infoPier)
    Friend Sections As New List(Of infoSection)
    Dim BeamSections As New List(Of BeamSection)

    Friend TopBeamRebars As New List(Of BeamRebar)
    Friend BottomBeamRebars As New List(Of BeamRebar)
    Friend BeamTies As New List(Of BeamTie)
    Friend MiddleRebars As New List(Of infoRebar)

    Dim DraftBeamRebars As New List(Of BeamRebar)
    Dim iDwg As AcadDrawing
    Dim BeamExtents3D As Extents3d
    Dim DesignBreaks As List(Of Double)
    Dim ExistingBreaks As List(Of Double)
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

        ' Draft polylines are classed by layer name, compared in upper case. Only the two listed
        ' layers go to the down list, and every other layer goes to the up list.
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
        ' These corners come from the outline alone and are taken before the pier extents are
        ' added below. The top, bottom and middle sort of the labels therefore uses the beam
        ' outline, not the piers.
        Dim maxer As Point3d = BeamExtents3D.MaxPoint
        Dim miner As Point3d = BeamExtents3D.MinPoint

        For Each section In breakInputs
            BreakInputPoints.Add(section.BlockReference.Position)
        Next
        For Each section In anchorInputs
            Dim ima As New infoAnchor(section)
            AnchorPoints.Add(ima)
        Next
        For Each pierInput In pierInputs
            ' The grown extents set the depth of the drafted span line in DraftAll and the callout
            ' X in CloneAndDraw.
            BeamExtents3D.AddExtents(pierInput.BlockReference.GeometricExtents)
            Dim ip As New infoPier(pierInput)
            Piers.Add(ip)
            ' Each pier gives two boundaries, one at each face. For a pier at X=1000 with width
            ' 400, the boundary at 800 ends a span (EndPier) and the one at 1200 starts the next
            ' (StartPier).
            Dim BeamSection1 As New BeamSection
            BeamSection1.StartX = ip.Position.X - ip.Width / 2
            BeamSection1.EndPier = ip
            BeamSections.Add(BeamSection1)
            Dim BeamSection2 As New BeamSection
            BeamSection2.StartX = ip.Position.X + ip.Width / 2
            BeamSection2.StartPier = ip
            BeamSections.Add(BeamSection2)

        Next

        For Each sectionInput In sectionInputs

            Dim inf As New infoSection(sectionInput)
            Sections.Add(inf)
        Next
        For Each tieinput In tieInputs
            Dim ittt As New infoTie(tieinput)
            Ties.Add(ittt)
        Next
        For Each rebarinput In rebarInputs
            Dim ii As New infoRebar(rebarinput)
            ' A label above the outline goes to the top list and one below it to the bottom list.
            ' A label inside the outline's height is kept for the draft bars in
            ' BreakAndSortExtraRebars.
            If rebarinput.BlockReference.Position.Y > maxer.Y Then
                TopRebars.Add(ii)
            ElseIf rebarinput.BlockReference.Position.Y < miner.Y Then
                BottomRebars.Add(ii)
            Else
                MiddleRebars.Add(ii)
            End If
        Next

        ' This must run first: it fills the two segment lists and adds a boundary for each
        ' vertical outline edge.
        CaptureREbarsFromInputSections(pline, TopRebars_ACAD, BotRebars_ACAD)

        ' Merges the boundaries and sets their heights. It must run before the bars are built,
        ' because the bars look up their end sections in BeamSections.
        Form1_CaptureREbarsFromInputSections(TopRebars_ACAD, BotRebars_ACAD)

        Form1_FullBeamCud(TopRebars_ACAD, TopBeamRebars)
        Form1_FullBeamCud(BotRebars_ACAD, BottomBeamRebars)

        For Each x In Rebars_Down_DesignBeams
            Try
                ' A polyline that fails to build a bar is dropped without notice.
                Dim ityesyesye As New BeamRebar(Me, x)
                DraftBeamRebars.Add(ityesyesye)
            Catch ex As Exception
            End Try

        Next

        Sections.Sort(Function(a, b) RebarHelpers.CompareLateBound(a, b))
        TopRebars.Sort(Function(a, b) RebarHelpers.CompareLateBound(a, b))
        BottomRebars.Sort(Function(a, b) RebarHelpers.CompareLateBound(a, b))
        Ties.Sort(Function(a, b) RebarHelpers.CompareLateBound(a, b))

        ' Runs after the sorts so that bars are matched against ordered label and section lists.
        AttachRebarSections()

        If BeamSections.Count > 0 Then
            Dim itesy As BeamSection = BeamSections(0)
            ' And binds tighter than OrElse, so this reads (imperial and sum > 200) or (metric and
            ' sum < 50). Only the first section is checked.
            If Settings_Imperial And itesy.RightHeight + itesy.LeftHeight > 200 OrElse Not Settings_Imperial And itesy.RightHeight + itesy.LeftHeight < 50 Then
                MessageBoxShow("The height from pier to first web rebar exceed 200mm, check for inconsistency and redraw the pier.")
            End If
        End If


    End Sub

    Friend Sub AttachRebarSections()
        For Each itey In TopBeamRebars
            itey.InitializeFromSources(TopRebars, Sections)
        Next
        For Each itey In BottomBeamRebars
            itey.InitializeFromSources(BottomRebars, Sections)
        Next

    End Sub


    Friend Sub BreakAndSortExtraRebars()
        Dim newbeamrebartops As New List(Of BeamRebar)
        For Each itey In DraftBeamRebars
            itey.AddOverlappingRebar(MiddleRebars)
            itey.FindSupportPoints(BreakInputPoints, AnchorPoints, Nothing)
            ' Pieces split off are gathered in a separate list, because a list cannot change while
            ' For Each walks it.
            itey.Break(newbeamrebartops)
        Next
        For Each itey In newbeamrebartops
            DraftBeamRebars.Add(itey)
        Next
        DraftBeamRebars.Sort(Function(a As Object, b As Object) RebarHelpers.CompareLateBound(a, b))
    End Sub


    Friend Sub SplitBeamRebars()
        Dim newbeamrebartops As New List(Of BeamRebar)
        For Each itey In TopBeamRebars
            itey.AttachToPolylines(BreakInputPoints, AnchorPoints, Rebars_Up_DesignBeams)
            itey.Break(newbeamrebartops)
        Next
        For Each itey In newbeamrebartops
            TopBeamRebars.Add(itey)
        Next
        TopBeamRebars.Sort(Function(a As Object, b As Object) RebarHelpers.CompareLateBound(a, b))
        Dim newbeamrebarbots As New List(Of BeamRebar)
        For Each itey In BottomBeamRebars
            itey.AttachToPolylines(BreakInputPoints, AnchorPoints, Rebars_Up_DesignBeams)
            itey.Break(newbeamrebarbots)
        Next
        For Each itey In newbeamrebarbots
            BottomBeamRebars.Add(itey)
        Next
        BottomBeamRebars.Sort(Function(a As Object, b As Object) RebarHelpers.CompareLateBound(a, b))
    End Sub

    Private Sub CaptureREbarsFromInputSections(ByVal [section] As Polyline, ByRef rebars_top As List(Of Object), ByRef rebars_bot As List(Of Object))
        Dim Prevp As Point3d
        Dim rebar_positons As New List(Of Object)
        ' Prevp starts at the last vertex, so the closing edge from the last vertex to the first
        ' is also examined.
        For k = 0 To [section].NumberOfVertices - 1
            Dim p As Point3d
            If k = 0 Then
                'PREV POINT 
                Prevp = [section].GetPoint3dAt([section].NumberOfVertices - 1)
            End If
            'NEXT POINT
            p = [section].GetPoint3dAt(k)
            ' A horizontal edge of nonzero length is a bar candidate and is stored left point
            ' first. A vertical edge adds a section boundary at its X. Slanted edges are ignored.
            If EqualX(Prevp.Y, p.Y, 0.01) Then
                If Not EqualX(Prevp.X, p.X, 0.01) Then
                    If Prevp.X < p.X Then
                        rebar_positons.Add(New Point3d() {Prevp, p})
                    Else
                        rebar_positons.Add(New Point3d() {p, Prevp})
                    End If
                End If
            Else
                If (EqualX(Prevp.X, p.X, 0.01)) Then
                    Dim ipu As New BeamSection
                    ipu.StartX = Prevp.X
                    BeamSections.Add(ipu)
                End If
            End If
            Prevp = p

        Next
        For k = 0 To rebar_positons.Count - 1
            Dim Point1 As Point3d = rebar_positons(k)(0)
            Dim Point2 As Point3d = rebar_positons(k)(1)
            ' An entry that already carries its side flag (three elements) is not compared again.
            If Not rebar_positons(k).Length = 3 Then
                For k2 = 0 To rebar_positons.Count - 1
                    If k <> k2 Then
                        Dim qwpoint1 As Point3d = rebar_positons(k2)(0)
                        Dim qwpoint2 As Point3d = rebar_positons(k2)(1)
                        ' For two edges that overlap in X, element 2 is set to True on the higher
                        ' one and False on the lower one. Remove and insert at the same index
                        ' keeps every other entry in place.
                        If (HorzOverlap(Point1, Point2, qwpoint1, qwpoint2)) Then
                            Dim selfabove As Boolean = (Point1.Y > qwpoint1.Y)
                            rebar_positons.RemoveAt(k)
                            rebar_positons.Insert(k, New Object() {Point1, Point2, selfabove})
                            rebar_positons.RemoveAt(k2)
                            rebar_positons.Insert(k2, New Object() {qwpoint1, qwpoint2, Not selfabove})
                        End If
                    End If
                Next
            End If
        Next
        For Each itz In rebar_positons
            If CBool(itz(2)) Then
                rebars_top.Add(New Object() {itz(0), itz(1)})
            Else
                rebars_bot.Add(New Object() {itz(0), itz(1)})
            End If
        Next
        ' The lists are sorted by left X so that FindOverlaps only has to compare neighbours.
        rebars_top.Sort(Function(a, b) CompareRebars(a, b))
        rebars_bot.Sort(Function(a, b) CompareRebars(a, b))
        FindOverlaps(rebars_top)
        FindOverlaps(rebars_bot)
    End Sub
    ''' <summary>
    ''' x1 gets the Y of the first top segment spanning the given X, and x2 the Y of the first
    ''' bottom one. When no segment spans it, that ByRef value keeps what the caller passed. Exit
    ''' For leaves only the inner loop.
    ''' </summary>
    Friend Sub FindSurfaceY(ByVal distfromStart As Double, ByRef x1 As Double, ByRef x2 As Double)
        Dim index As Integer = 0
        For Each rebars_x In New List(Of Object)() {TopRebars_ACAD, BotRebars_ACAD}
            For Each itey In rebars_x
                Dim Left As Point3d = itey(0)
                Dim Right As Point3d = itey(1)
                If Left.X <= distfromStart AndAlso distfromStart <= Right.X Then
                    If index = 0 Then
                        x1 = Left.Y
                    Else
                        x2 = Left.Y
                    End If
                    Exit For
                End If
            Next
            index += 1
        Next
    End Sub

    ''' <summary>
    ''' Joins neighbours where one segment ends at the point where the next begins, for example
    ''' 0..500 and 500..1200 at the same Y become 0..1200. After each join the scan restarts, and it
    ''' stops when a full pass joins nothing.
    ''' </summary>
    Private Sub FindOverlaps(ByVal PositionData As List(Of Object))
        Dim ints As New List(Of Integer)
        Do
            Dim ifound As Boolean = False
            For k = 0 To PositionData.Count - 2
                Dim point1 As Point3d = PositionData(k)(0)
                Dim point2 As Point3d = PositionData(k)(1)
                Dim qwpoint1 As Point3d = PositionData(k + 1)(0)
                Dim qwpoint2 As Point3d = PositionData(k + 1)(1)
                If EqualX(point2.X, qwpoint1.X, 0.01) And EqualX(point2.Y, qwpoint1.Y, 0.01) Then
                    PositionData.RemoveAt(k + 1)
                    PositionData.RemoveAt(k)
                    PositionData.Insert(k, New Point3d() {point1, qwpoint2})
                    ifound = True
                    Exit For
                End If
            Next
            If Not ifound Then
                Exit Do
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Orders by left X only. Segments with equal left X compare as 0, and their order after Sort
    ''' is not fixed.
    ''' </summary>
    Private Function CompareRebars(ByVal p1 As Object, ByVal p2 As Object) As Integer
        Dim Point1 As Point3d = p1(0)
        Dim PointCUT As Point3d = p1(1)
        Dim qwpoint1 As Point3d = p2(0)
        Dim qwpoint2 As Point3d = p2(1)

        If Point1.X < qwpoint1.X Then
            Return -1
        ElseIf Point1.X > qwpoint1.X Then
            Return 1
        End If
        Return 0
    End Function
    Private Sub Form1_CaptureREbarsFromInputSections(ByVal rebars_top As List(Of Object), ByVal rebars_bot As List(Of Object))
        ' Boundaries within 0.01 in X, whether from pier faces or vertical edges, collapse to the
        ' first one in the group. It takes the StartPier and EndPier found anywhere in that group.
        Dim compiledSections_Grouped = Grouping(BeamSections, Function(a As BeamSection, b As BeamSection) EqualX(a.StartX, b.StartX, 0.01))
        BeamSections.Clear()
        For Each gi As List(Of Object) In compiledSections_Grouped
            Dim PierStart As infoPier = Nothing
            Dim PierEnd As infoPier = Nothing
            Dim ibb As BeamSection = gi(0)
            BeamSections.Add(ibb)
            For Each giitem As BeamSection In gi
                If giitem.StartPier IsNot Nothing Then
                    PierStart = giitem.StartPier
                End If
                If giitem.EndPier IsNot Nothing Then
                    PierEnd = giitem.EndPier
                End If
            Next
            ibb.StartPier = PierStart
            ibb.EndPier = PierEnd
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
        For Each nef In BeamSections
            Dim topLeft As Object = Nothing
            Dim topRight As Object = Nothing
            Dim botLeft As Object = Nothing
            Dim botRight As Object = Nothing
            For Each tops In rebars_top
                Dim Point1TOP As Point3d = tops(0)
                Dim Point2TOP As Point3d = tops(1)
                ' The first segment ending more than 0.1 past the boundary is the one on its
                ' right.
                If Point2TOP.X - 0.1 > nef.StartX Then
                    topRight = tops
                    Exit For
                End If
            Next
            ' Reversing searches from the last segment for the one on the left. The list is
            ' reversed back afterwards because later code relies on its left-to-right order.
            rebars_top.Reverse()
            For Each tops In rebars_top
                Dim Point1TOP As Point3d = tops(0)
                Dim Point2TOP As Point3d = tops(1)
                If Point1TOP.X + 0.1 < nef.StartX Then
                    topLeft = tops
                    Exit For
                End If
            Next
            rebars_top.Reverse()
            For Each bots In rebars_bot
                Dim Point1BOT As Point3d = bots(0)
                Dim Point2BOT As Point3d = bots(1)
                If Point2BOT.X - 0.1 > nef.StartX Then
                    botRight = bots
                    Exit For
                End If
            Next
            rebars_bot.Reverse()
            For Each bots In rebars_bot
                Dim Point1BOT As Point3d = bots(0)
                Dim Point2BOT As Point3d = bots(1)
                If Point1BOT.X + 0.1 < nef.StartX Then
                    botLeft = bots
                    Exit For
                End If
            Next
            rebars_bot.Reverse()
            ' At the beam ends one side has no segment, so indexing Nothing throws and that side's
            ' heights stay unset. If only the bottom is missing, the top value is still stored
            ' before the throw.
            Try
                nef.LeftTop = topLeft(0).Y
                nef.LeftBottom = botLeft(0).Y
            Catch ex As Exception
            End Try
            Try
                nef.RightTop = topRight(0).Y
                nef.RightBottom = botRight(0).Y
            Catch ex As Exception
            End Try
        Next
    End Sub
    Private Sub Form1_FullBeamCud(ByVal rebars_bot As List(Of Object), ByVal BotRebars As List(Of BeamRebar))
        For Each xsz In rebars_bot
            Dim Point1 As Point3d = xsz(0)
            Dim Point2 As Point3d = xsz(1)
            ' The bar is flagged as top only when the target list is TopBeamRebars itself.
            Dim topsaz As New BeamRebar(Me, Point1, Point2, BotRebars Is TopBeamRebars)
            For Each nef In BeamSections
                ' The sections are sorted by X, so the start boundary is met before the end one.
                ' The loop stops once the end boundary is found.
                If EqualX(nef.StartX, topsaz.StartPoint.X, 0.01) Then
                    topsaz.StartSection = nef
                ElseIf EqualX(nef.StartX, topsaz.EndPoint.X, 0.01) Then
                    topsaz.EndSection = nef
                    Exit For
                End If
            Next
            ' Every bar must end on two boundaries, otherwise error 2411 is raised.
            If topsaz.StartSection Is Nothing OrElse topsaz.EndSection Is Nothing Then
                Err.Raise(2411, Nothing, LazyStringTable.GetString28(), Nothing, Nothing)
            End If
            topsaz.AutodetectHooks()
            BotRebars.Add(topsaz)
        Next
    End Sub
    ''' <summary>
    ''' Creates the two drafting layers only if they are missing, with ACI colours 6 and 4.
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
    Private Sub ListBeamSections_ComputeStartXEnd()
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
                ' The two faces of one pier give an existing break at the pier centre, for example
                ' (800+1200)/2 = 1000. A span running from one pier to the next gives a design
                ' break at mid-span.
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

        For Each ff In TopBeamRebars
            Dim currpos As Double = ff.StartPoint.X
            For Each qw As Double In DesignBreaks
                ' A split is kept only if it is more than 12 from both bar ends and at least 80
                ' from the previous split, or from the bar start, and from the end. For a bar from
                ' 0 to 300, a break at 150 is kept and one at 50 is not. Top bars use design
                ' breaks and bottom bars use existing breaks.
                If qw - ff.StartPoint.X > 12 AndAlso ff.EndPoint.X - qw > 12 AndAlso qw - currpos >= 80 AndAlso ff.EndPoint.X - qw >= 80 Then
                    ff.SplitPositions.Add(qw)
                    currpos = qw
                End If
            Next
        Next
        For Each ff In BottomBeamRebars
            Dim currpos As Double = ff.StartPoint.X
            For Each qw As Double In ExistingBreaks
                If qw - ff.StartPoint.X > 12 AndAlso ff.EndPoint.X - qw > 12 AndAlso qw - currpos >= 80 AndAlso ff.EndPoint.X - qw >= 80 Then
                    ff.SplitPositions.Add(qw)
                    currpos = qw
                End If
            Next
        Next
    End Sub

    Friend Sub DraftAll(ByVal iDwg As AcadDrawing)
        Me.iDwg = iDwg
        EnsureLayers(Me.iDwg)
        Dim bt As AcadBlock = New AcadBlock(Me.iDwg.CurSpace(OpenMode.ForRead), Me.iDwg)

        Dim diffy As Double = BeamExtents3D.MaxPoint.Y - BeamExtents3D.MinPoint.Y
        ' The span line sits half the beam-and-pier height below the lowest point.
        Dim oriy As Double = BeamExtents3D.MinPoint.Y - diffy * 0.5
        Dim c As Integer = 0
        For c = 0 To BeamSections.Count - 2
            Dim secta As BeamSection = BeamSections(c)
            Dim sectb As BeamSection = BeamSections(c + 1)
            ' A gap that is the inside of one pier is skipped. Every other gap gets a line between
            ' its boundaries, with ticks of ±10 in imperial units or ±200 in metric.
            If secta.EndPier IsNot Nothing And sectb.StartPier IsNot Nothing Then
            Else
                Dim heig As Double
                If Settings_Imperial Then
                    heig = 10
                Else
                    heig = 200
                End If
                Dim leftoe As Point3d = New Point3d(secta.StartX, oriy, 0)
                Dim rightoe As Point3d = New Point3d(sectb.StartX, oriy, 0)
                bt.AddLine(leftoe, rightoe).Layer = LazyStringTable.GetString29()
                leftoe = New Point3d(secta.StartX, oriy + heig, 0)
                rightoe = New Point3d(secta.StartX, oriy - heig, 0)
                bt.AddLine(leftoe, rightoe).Layer = LazyStringTable.GetString29()
                leftoe = New Point3d(sectb.StartX, oriy + heig, 0)
                rightoe = New Point3d(sectb.StartX, oriy - heig, 0)
                bt.AddLine(leftoe, rightoe).Layer = LazyStringTable.GetString29()
            End If
        Next

        ' Split positions are filled here, before any bar is drafted.
        ListBeamSections_ComputeStartXEnd()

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

    Private Sub ListBeamTies()
        Dim sectora As BeamSection = Nothing
        Dim sectorb As BeamSection
        Dim TieB As BeamTie
        Dim TieA As BeamTie = Nothing
        Dim BeamSections_tobedeleted As New List(Of BeamSection)
        For Each t In BeamSections
            sectora = t
            ' Boundaries that lie between a pier's left face and its right face are collected for
            ' removal. They are removed after the loop, because the list cannot change while it is
            ' enumerated.
            If sectora.EndPier IsNot Nothing Then
                Dim boolean2 As Boolean = False
                For Each u In BeamSections
                    sectorb = u
                    If sectorb Is sectora Then
                        boolean2 = True
                    ElseIf boolean2 Then
                        If sectora.EndPier Is sectorb.StartPier Then
                            Exit For
                        Else
                            BeamSections_tobedeleted.Add(sectorb)
                        End If
                    End If
                Next
            End If
        Next

        For Each item In BeamSections_tobedeleted
            BeamSections.Remove(item)
        Next

        sectora = Nothing
        For Each t In BeamSections
            sectorb = t
            If sectora IsNot Nothing Then
                If sectora.EndPier IsNot Nothing And sectorb.StartPier IsNot Nothing Then
                Else
                    ' A tie needs the right height of one section to equal the left height of the
                    ' next. When they differ, only a message is shown.
                    If sectora.RightHeight <> sectorb.LeftHeight Then
                        MessageBoxShow("there is a mismatch between the height at the end of the section to the height of the start of the next section")
                    Else
                        TieB = New BeamTie(Me, sectora, sectorb)
                        BeamTies.Add(TieB)
                        ' Each tie links to the one created before it, so the first tie has no
                        ' NextTie.
                        TieB.NextTie = TieA
                        TieA = TieB
                    End If
                End If
            End If
            sectora = sectorb
        Next
    End Sub

    Friend Sub CloneAndDraw(ByVal Vect As Vector3d, ByVal iDwg As AcadDrawing)
        Me.iDwg = iDwg
        ' The current space is opened for write so that the clones can be appended.
        Me.iDwg.CurSpace(OpenMode.ForRead).UpgradeOpen()
        EnsureLayers(Me.iDwg)
        BeamCallout.InitializeCallout()
        SplitBeamRebars()
        BreakAndSortExtraRebars()
        ListBeamTies()


        ' Reset here so that the message below only reports errors from this run's ties.
        BeamTie.TieShapeNAError = False
        Dim IdCollection As New Collection
        Dim DBOJ As Entity = Nothing
        Dim Colckection As New ObjectIdCollection
        For Each pier As infoPier In Piers
            Colckection.Add(pier.Block.ObjectId)
        Next
        Dim Mapperbl As New IdMapping


        ' The IdMapping also lists objects owned by the piers. Only entities are kept for the
        ' move.
        Me.iDwg.Database.DeepCloneObjects(Colckection, Me.iDwg.CurSpace(OpenMode.ForRead).ObjectId, Mapperbl, False)

        For Each xb As IdPair In Mapperbl
            DBOJ = TryCast(Me.iDwg.Transaction.GetObject(xb.Value, OpenMode.ForWrite), Entity)
            If Not DBOJ Is Nothing Then
                IdCollection.Add(DBOJ)
            End If
        Next
        DBOJ = CType(Beam.Clone, Entity)
        Me.iDwg.CurSpace(OpenMode.ForRead).AppendEntity(DBOJ)
        Me.iDwg.Transaction.AddNewlyCreatedDBObject(DBOJ, True)
        IdCollection.Add(DBOJ)
        Dim beamExt As Extents3d = Beam.GeometricExtents
        Dim mibe As Point3d = beamExt.MinPoint
        ' Counts the entities present before drawing. The loop further down uses this count to
        ' pick up everything drawn afterwards.
        Dim indexer As Long = 0
        For Each itee As ObjectId In Me.iDwg.CurSpace(OpenMode.ForRead)
            indexer += 1
        Next


        For Each itmm In TopBeamRebars
            itmm.DrawThis(Me.iDwg, IdCollection)
        Next
        For Each itmm In BottomBeamRebars
            itmm.DrawThis(Me.iDwg, IdCollection)
        Next

        For Each itmw In BeamTies
            itmw.DrawThis(Me.iDwg)
        Next

        For Each rebarz In DraftBeamRebars
            Try
                rebarz.DrawThis(Me.iDwg, Nothing)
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



        Dim up As ObjectId
        ' Walks the current space from the saved count onward. Once past the end,
        ' ElementAtOrDefault gives a null id, GetObject throws, and the loop ends. Erased entities
        ' are not moved.
        Do
            Try
                up = CType(Me.iDwg.CurSpace(OpenMode.ForRead).Cast(Of Object)().ElementAtOrDefault(CInt(indexer)), ObjectId)
                DBOJ = Me.iDwg.Transaction.GetObject(up, OpenMode.ForWrite)
            Catch ex As Exception
                Exit Do
            End Try
            If Not CType(DBOJ, DBObject).IsErased Then
                IdCollection.Add(DBOJ)
            End If
            indexer += 1
        Loop


        Dim mat As Matrix3d = Matrix3d.Displacement(Vect)
        For Each itew As Entity In IdCollection
            Try
                ' Attribute references and sequence ends are skipped because they belong to a
                ' block reference and move with it.
                If Not itew.GetType = GetType(AttributeReference) AndAlso Not itew.GetType = GetType(SequenceEnd) Then
                    CType(itew, DBObject).UpgradeOpen()
                    itew.TransformBy(mat)
                End If
            Catch ex As Exception
            End Try
        Next

    End Sub
End Class
End Namespace
