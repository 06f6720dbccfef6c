' Draws the ties of one beam span, between a left and a right section, into an AutoCAD block, and
' adds their callouts. The constructor picks the matching section and tie records. DrawThis must
' run first: it creates TieBlock, which the drawing helpers add lines to. It then works out the
' end limits from piers or section changes and draws a left group, a right group and the middle
' stretch through pDrawThis, using pTieLength for the bending text. TieShapeNAError is shared by
' all instances, and AlternateCallout carries over from one callout to the next.
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports JTBW_AutoCAD
Imports CyriRa.Commons
Imports App.Resources

Namespace RalleVia

Public Class BeamTie

    ''' Parent variable
    Friend Detailing As BeamDetailing

    ''' <summary>
    ''' LeftSection supplies the start X, the top and height used for every tie line, and the
    ''' StartPier. RightSection supplies the end X (its StartX) and the EndPier.
    ''' </summary>
    Friend LeftSection As BeamSection
    Friend RightSection As BeamSection

    ''' <summary>
    ''' DrawThis replaces this with the result of Clone before writing pier values into its fields.
    ''' </summary>
    Private TieInfo As infoTie
    Private SectionInfo As infoSection

    ''' <summary>
    ''' Read only in DrawThis. When the left pier's extents cancel out and a following tie exists,
    ''' the start moves by one more spacing.
    ''' </summary>
    Friend NextTie As BeamTie

    ''' <summary>
    ''' Created in DrawThis. pDrawLeftTie and pDrawThis add lines to it, and pDrawThis inserts
    ''' callouts into its Drawing, so neither can run before DrawThis.
    ''' </summary>
    Private TieBlock As AcadBlock
    ''' <summary>
    ''' Shared across all instances. pTieLength sets it for an unknown mark, after which pDrawThis
    ''' gives every callout the error text. Nothing in this class clears it.
    ''' </summary>
    Public Shared TieShapeNAError As Boolean
    ''' <summary>
    ''' Flipped after each middle callout, so the flag passed to BeamCallout.NewCallout alternates.
    ''' The passed value is always False when My.Settings.AllTieCBottom is set.
    ''' </summary>
    Private AlternateCallout As Boolean

    ''' <summary>
    ''' Takes the first section and first tie record that FilterMatchingItems returns for this tie.
    ''' An empty result throws on info(0).
    ''' </summary>
    Public Sub New(ByVal iParent As BeamDetailing, ByVal iLeftSect As BeamSection, ByVal iRightSec As BeamSection)
        Detailing = iParent
        LeftSection = iLeftSect
        RightSection = iRightSec
        Dim info As List(Of Object)
        info = Callbacks.RebarHelpers.FilterMatchingItems(Me, Detailing.Sections)
        SectionInfo = info(0)
        info = Callbacks.RebarHelpers.FilterMatchingItems(Me, Detailing.Ties)
        TieInfo = info(0)
    End Sub

    ''' <summary>
    ''' Returns Diameter with Metric sign
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property DiameterInMetric()
        Get
            ' The value is the tie record's metric flag, a Boolean, not a text.
            Return TieInfo.IsMetric
        End Get
    End Property

    ''' <summary>
    ''' Returns diameter in text
    ''' </summary>
    ''' <returns>Return diameter in text, if numeric, symbol I or m must not be added yet </returns>
    Public ReadOnly Property DiameterText()
        Get
            Return TieInfo.DiameterText
        End Get
    End Property

    ''' <summary>
    ''' Returns Tie Diameter
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property Diameter()
        Get
            Return TieInfo.Diameter
        End Get
    End Property

    ''' <summary>
    ''' Calculate bending length of tie
    ''' </summary>
    ''' <param name="furtherdimension">Width/Depth of beam to calculate length</param>
    ''' <param name="diameter">Diameter of tie</param>
    ''' <param name="Inside">Tie Bar located inside or outside</param>
    ''' <returns>All bending dimensions</returns>
    Private Function pTieLength(ByVal furtherdimension As Double, ByVal diameter As Double, ByVal Inside As Boolean) As String
        Dim Dim1 As Double, Dim2 As Double, Dim3 As Double, Dim4 As Double, Dim5 As Double
        Dim last90 As Double, A180 As Double, Dim9 As Double, Dim10 As Double, Dim11 As Double
        ' The result starts with a table prefix and the mark. It then gains one key/value pair for
        ' each positive length.
        Dim LastDimension As String = LazyStringTable.GetString33() & TieInfo.Mark
        Dim YLength As Double = 1.0 'Default Bending Length of a normal bending dimension
        Dim XLength As Double = 1.0 'Default Bending Length of the other normal bending dimension X
        Dim leng As Double
        Dim keyIndex As Integer
        Dim keystr As String
        ' Each known shape gets its hook lengths from CyriRa.RebarItem into YLength and XLength
        ' (plus last90 or A180). The legs come from the section: the width less both offsets, and
        ' the height less two gaps.
        Select Case TieInfo.Mark 'Tie Shape
            Case LazyStringTable.GetString34(), LazyStringTable.GetString35()
                If TieInfo.Mark = LazyStringTable.GetString34() Then
                    ' Only the 135 hook fills last90. With the 90 hook it stays 0, and its key is
                    ' left out of the text.
                    CyriRa.RebarItem.pGetStandard135HookForStirrup(YLength, XLength, last90, diameter, Inside, False)
                Else
                    CyriRa.RebarItem.pGetStandard90HookForStirrup(YLength, XLength, diameter, Inside, False)
                End If
                ' Closed shape: Dim2 and Dim4 are the width legs, Dim1 and Dim3 the height legs.
                ' For example, width 300 with offsets 40 and 40 gives 220, and height 500 with Gap
                ' 25 gives 450.
                Dim2 = furtherdimension - SectionInfo.StartOffset - SectionInfo.EndOffset
                Dim4 = Dim2
                Dim1 = SectionInfo.Height - SectionInfo.Gap * 2
                Dim3 = Dim1
            ' Open shapes: width legs Dim1 and Dim3 around one height leg Dim2. Dim4 stays 0 and
            ' is skipped.
            Case LazyStringTable.GetString36(), LazyStringTable.GetString37(), LazyStringTable.GetString38() '135 Bending Tie Bar
                CyriRa.RebarItem.pGetStandard135HookForStirrup(YLength, XLength, last90, diameter, Inside, False)
                Dim1 = furtherdimension - SectionInfo.StartOffset - SectionInfo.EndOffset
                Dim3 = Dim1
                Dim2 = SectionInfo.Height - SectionInfo.Gap * 2
            ' Same legs as the 135 shapes. The 180 hook also receives the mark and fills A180.
            Case LazyStringTable.GetString39(), LazyStringTable.GetString40(), LazyStringTable.GetString41() '180 Bending Tie Bar
                CyriRa.RebarItem.pGetStandard180Hook(YLength, XLength, A180, diameter, TieInfo.Mark, Inside, False)
                Dim1 = furtherdimension - SectionInfo.StartOffset - SectionInfo.EndOffset
                Dim3 = Dim1
                Dim2 = SectionInfo.Height - SectionInfo.Gap * 2
            ' Unknown mark: the hooks are zeroed and all legs stay 0, so the text holds only the
            ' prefix and the mark.
            Case Else
                TieShapeNAError = True
                YLength = 0 : XLength = 0
        End Select
        keyIndex = 0
        ' The array order must match AllDimensionKeys. keyIndex advances even for skipped zeros,
        ' so the array at position i always pairs with key i. Dim5 and Dim9 to Dim11 are never
        ' assigned here, so they never appear.
        For Each leng In New Double() {YLength, Dim1, Dim2, Dim3, Dim4, Dim5, XLength, last90, A180, Dim9, Dim10, Dim11}
            If leng > 0 Then
                ' For example, with a 90 hook, keys 7 and 8 (last90, A180) are skipped, while key
                ' 6 still belongs to XLength.
                keystr = CyriRa.RebarItem.AllDimensionKeys()(keyIndex)
                LastDimension = LastDimension & LazyStringTable.GetString42() & keystr & LazyStringTable.GetString43() _
                    & Length2Text(leng, False, False, 1)
            End If
            keyIndex += 1
        Next

        Return LastDimension
    End Function

    ''' <summary>
    ''' Fills StartX to EndX in up to three parts: a left group from the left pier, a right group
    ''' counted back from the end, and the middle stretch from the tie record. An end without pier
    ''' data gets a single tie line instead. An end group that runs into the other end draws only
    ''' itself and leaves the method.
    ''' </summary>
    Public Sub DrawThis(mDwg As AcadDrawing)

        TieInfo = TieInfo.Clone
        TieBlock = New AcadBlock(mDwg.CurSpace(OpenMode.ForRead), mDwg)
        ' A mark equal to this table text is treated as the first closed shape, so pTieLength
        ' finds a known case.
        If TieInfo.Mark = LazyStringTable.GetString44() Then TieInfo.Mark = LazyStringTable.GetString34()

        'Default pier
        Dim Y As Double = LeftSection.RightHeight
        Dim Lastdimension As String
        Dim BeyonPier2 As Double, BeyonPier1 As Double

        ' Both end distances start at 2 under imperial settings or 40 otherwise, before the
        ' adjustments below.
        BeyonPier1 = If(Settings_Imperial, 2, 40)
        BeyonPier2 = BeyonPier1

        ' With no left pier, the start moves in by the larger section offset. This happens when
        ' the left section has zero left height, or its two sides differ in top or height.
        If Me.LeftPier Is Nothing Then
            If (LeftSection.LeftHeight = 0) OrElse (LeftSection.LeftTop <> LeftSection.RightTop) OrElse (LeftSection.LeftHeight <> LeftSection.RightHeight) Then
                BeyonPier1 += Math.Max(SectionInfo.StartOffset, SectionInfo.EndOffset)
            End If
        Else
            ' With a pier, the start comes from its right extent less half its width. The pier's
            ' tie data goes into LeftDiameter, Length (the spacing) and Group (the count).
            BeyonPier1 = -Me.LeftPier.Width / 2 + Me.LeftPier.RightExtent
            TieInfo.LeftDiameter = Me.LeftPier.Diameter
            TieInfo.IsLeftMetric = Me.LeftPier.IsMetric
            TieInfo.Length = Me.LeftPier.Spacing
            TieInfo.Group = Me.LeftPier.BarCount

            ' Extents summing to within 0.01 of zero, with another tie following, shift the start
            ' by the pier spacing. If no pier spacing is set, the record's own spacing is used.
            If EqualX(Me.LeftPier.LeftExtent + Me.LeftPier.RightExtent, 0, 0.01) AndAlso Me.NextTie IsNot Nothing Then
                If TieInfo.Length > 0 Then
                    BeyonPier1 += TieInfo.Length
                Else
                    BeyonPier1 += TieInfo.Spacing
                End If
            End If
        End If

        ' Mirror of the left end. The right pier data goes into Offset (the spacing) and Index
        ' (the count), and the distance comes from the pier's left extent.
        If Me.RightPier Is Nothing Then
            If (RightSection.RightHeight = 0) OrElse (RightSection.LeftTop <> RightSection.RightTop) OrElse (RightSection.LeftHeight <> RightSection.RightHeight) Then
                BeyonPier2 += Math.Max(SectionInfo.StartOffset, SectionInfo.EndOffset)
            End If
        Else
            TieInfo.RightDiameter = Me.RightPier.Diameter
            TieInfo.IsRightMetric = Me.RightPier.IsMetric
            TieInfo.Offset = Me.RightPier.Spacing
            TieInfo.Index = Me.RightPier.BarCount
            BeyonPier2 = -Me.RightPier.Width / 2 + Me.RightPier.LeftExtent
        End If

        ' An end without pier data takes the tie's own diameter and unit flag.
        If TieInfo.LeftDiameter = 0 Then
            TieInfo.LeftDiameter = TieInfo.Diameter : TieInfo.IsLeftMetric = TieInfo.IsMetric
        End If
        If TieInfo.RightDiameter = 0 Then
            TieInfo.IsRightMetric = TieInfo.IsMetric : TieInfo.RightDiameter = TieInfo.Diameter
        End If


        Dim FromX As Double, ToX As Double, Spacing As Double

        FromX = Me.StartX + BeyonPier1
        ToX = 0

        Dim calloutText As String
        Dim DrawStartTie As Boolean
        Dim DrawEndTie As Boolean
        ' IIf returns Object, so the chosen unit text is converted on assignment.
        Dim unitMark As String = IIf(Settings_Imperial, LazyStringTable.GetString45(), LazyStringTable.GetString44())


        ' A left group needs both a count and a spacing. For example, FromX 40, Group 5 and Length
        ' 150 give ToX = 40 + 4*150 = 640.
        If (TieInfo.Group > 0 And TieInfo.Length > 0) Then
            ToX = FromX + (TieInfo.Group - 1) * TieInfo.Length
            Lastdimension = pTieLength(Y, TieInfo.LeftDiameter, TieInfo.IsLeftMetric)
            ' A group passing the end limit is clipped there. Its callout text carries no count,
            ' and nothing else is drawn.
            If (ToX > Me.EndX - BeyonPier2) Then
                ToX = Me.EndX - BeyonPier2
                Dim LeftDiaText As String = TieInfo.leftDiameterText + LazyStringTable.GetString46() + TieInfo.Length.ToString + unitMark
                Me.pDrawThis(FromX, ToX, TieInfo.Length, TieInfo.LeftDiameter, LeftDiaText, Lastdimension,
                             Horz:=IIf(LeftSection.LeftHeight = 0, True, False))

                ' Marks the most recently collected callout as lying at the beam end.
                BeamCallout.Collected.Last().AtBeamEnd = True
                Exit Sub
            Else
                Dim LeftDiaText As String = TieInfo.Group.ToString + LazyStringTable.GetString22() + TieInfo.leftDiameterText + LazyStringTable.GetString46() + TieInfo.Length.ToString + unitMark
                Me.pDrawThis(FromX, ToX, TieInfo.Length, TieInfo.LeftDiameter, LeftDiaText, Lastdimension,
                            Horz:=IIf(LeftSection.LeftHeight = 0, True, False))
                BeamCallout.Collected.Last().AtBeamEnd = True
            End If
        Else
            ' No left group: one line at FromX. DrawStartTie tells the middle group that this
            ' position is taken.
            Me.pDrawLeftTie(FromX)
            DrawStartTie = True
            ToX = FromX
        End If

        Dim ToEndItem As Double, FromEndItem As Double
        ' If the start already lies past the end limit, both right bounds collapse to EndX and no
        ' right group is drawn.
        If ToX > (Me.EndX - BeyonPier2) Then
            ToEndItem = Me.EndX
            FromEndItem = Me.EndX
        ElseIf (TieInfo.Index > 0 And TieInfo.Offset > 0) Then
            Lastdimension = pTieLength(Y, TieInfo.RightDiameter, TieInfo.IsRightMetric)
            FromEndItem = Me.EndX - BeyonPier2
            ToEndItem = FromEndItem - (TieInfo.Index - 1) * TieInfo.Offset
            ' If it would reach back past the left group, it is stopped 2 units right of ToX, the
            ' count is dropped from its callout, and drawing ends.
            If ToEndItem < ToX Then
                Dim RightDiaText As String = TieInfo.rightDiameterText + LazyStringTable.GetString46() + TieInfo.Offset.ToString + unitMark
                ToEndItem = ToX + 2
                Me.pDrawThis(FromEndItem, ToEndItem, -TieInfo.Offset, TieInfo.RightDiameter.ToString, RightDiaText, Lastdimension, Horz:=IIf(RightSection.RightHeight = 0, True, False))
                BeamCallout.Collected.Last().AtBeamEnd = True
                Exit Sub
            Else
                Dim RightDiaText As String = TieInfo.Index.ToString + LazyStringTable.GetString22() + TieInfo.rightDiameterText + LazyStringTable.GetString46() + TieInfo.Offset.ToString + unitMark
                Me.pDrawThis(FromEndItem, ToEndItem, -TieInfo.Offset, TieInfo.RightDiameter.ToString, RightDiaText, Lastdimension, Horz:=IIf(RightSection.RightHeight = 0, True, False))
                BeamCallout.Collected.Last().AtBeamEnd = True
            End If
        Else
            ' No right group: one line at the end limit, flagged by DrawEndTie.
            ToEndItem = Me.EndX - BeyonPier2
            Me.pDrawLeftTie(ToEndItem)
            DrawEndTie = True
            FromEndItem = ToEndItem
        End If

        Dim Numbers As Integer
        'Additional Stirrups, if any
        If ToX < ToEndItem Then
            FromX = ToX : ToX = ToEndItem
            Lastdimension = pTieLength(Y, TieInfo.Diameter, TieInfo.IsMetric)
            ' A positive Sequence fixes the total: end lines already drawn are subtracted and the
            ' rest split the gap evenly. For example, a gap of 1000, Sequence 5 and both ends
            ' drawn give 3 lines at spacing 1000/4 = 250.
            If TieInfo.Sequence > 0 Then
                Numbers = TieInfo.Sequence
                If DrawStartTie Then Numbers -= 1
                If DrawEndTie Then Numbers -= 1
                Spacing = (ToX - FromX) / (Numbers + 1)
                FromX += Spacing
                ToX -= Spacing
                calloutText = TieInfo.Sequence.ToString + LazyStringTable.GetString22() + TieInfo.DiameterText
                Me.pDrawThis(FromX, ToX, Spacing, TieInfo.Diameter, calloutText, Lastdimension,
                             False, DrawStartTie, DrawEndTie, Additional:=True)
                Exit Sub
            Else
                ' Otherwise the record spacing is used, stepping in one spacing from each end. The
                ' stretch is drawn only if an end line was placed here or the gap exceeds one
                ' spacing.
                If DrawStartTie OrElse DrawEndTie OrElse (ToX - FromX > TieInfo.Spacing) Then
                    calloutText = TieInfo.DiameterText + LazyStringTable.GetString46() + TieInfo.Spacing.ToString + unitMark
                    FromX = FromX + TieInfo.Spacing
                    FromEndItem = ToX - TieInfo.Spacing
                    Me.pDrawThis(FromX, FromEndItem, TieInfo.Spacing, TieInfo.Diameter, calloutText, Lastdimension,
                                 Horz:=False, startdrawn:=DrawStartTie, endDrawn:=DrawEndTie, Additional:=True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws one line from the left section top less StartOffset down to its bottom plus EndOffset.
    ''' Heights always come from LeftSection, also for the right end line.
    ''' </summary>
    Private Sub pDrawLeftTie(ByVal FromX As Double)
        Dim v1 As Point3d, v2 As Point3d
        Dim YStart As Double = Me.LeftSection.RightTop - Me.SectionInfo.StartOffset
        Dim YEnd As Double = Me.LeftSection.RightTop - Me.LeftSection.RightHeight + Me.SectionInfo.EndOffset
        v1 = New Point3d(FromX, YStart, 0)
        v2 = New Point3d(FromX, YEnd, 0)
        Dim obj As Line = Me.TieBlock.AddLine(v1, v2)
        obj.Layer = LazyStringTable.GetString30()
        obj.Color = Color.FromColorIndex(ColorMethod.ByAci, 2)
    End Sub

    ''' <summary>
    ''' Draws lines from fromX in steps of spacing until toX is passed, collecting a leader point
    ''' for each. It then builds the callout text and places either a horizontal end callout or a
    ''' BeamCallout. A negative spacing steps right to left.
    ''' </summary>
    Public Sub pDrawThis(ByVal fromX As Double, ByRef toX As Double,
                            ByVal spacing As Double,
                            ByVal diameter As Double, ByVal callout As String, ByVal bendingText As String,
                            Optional ByVal Horz As Boolean = False,
                            Optional ByVal startdrawn As Boolean = False,
                            Optional ByVal endDrawn As Boolean = False, Optional ByVal Additional As Boolean = False)
        ' A spacing within 0.01 of zero could not move X, so that case, like a non-positive
        ' diameter, draws nothing.
        If diameter <= 0 OrElse EqualX(spacing, 0, 0.01) Then Exit Sub

        Dim Y0 As Double = LeftSection.RightTop - Me.SectionInfo.StartOffset
        Dim Y1 As Double = LeftSection.RightTop - LeftSection.RightHeight + Me.SectionInfo.EndOffset

        Dim X As Double = fromX

        ' The callout height lies 30% of the way up from the bottom. For example, Y0 500 and Y1 0
        ' give 150.
        Dim CalloutY As Double = Y1 * 0.7 + Y0 * 0.3
        Dim pts As New List(Of Point3d)

        Dim count As Integer

        ' An end already drawn by the caller lies one spacing outside the range and gets its
        ' leader point there.
        If startdrawn Then
            pts.Add(New Point3d(fromX - spacing, CalloutY, 0))
            count += 1
        End If
        ' Keeps going while X is within 0.01 of toX or still on the near side for the step
        ' direction. For example, 0 to 600 by 200 draws at 0, 200, 400 and 600, then stops at 800.
        Do Until (Not EqualX(X, toX, 0.01)) AndAlso (X < toX Xor spacing > 0)
            Dim V1 As Point3d = New Point3d(X, Y0, 0)
            Dim v2 As Point3d = New Point3d(X, Y1, 0)
            Dim obj As Line = Me.TieBlock.AddLine(V1, v2)
            obj.Layer = LazyStringTable.GetString30()
            obj.Color = Color.FromColorIndex(ColorMethod.ByAci, 2)
            count += 1
            pts.Add(New Point3d(X, CalloutY, 0))
            X += spacing
        Loop
        ' Adds one filler line when the last line falls short of toX by more than 0.2 spacing. For
        ' example, 0 to 1000 by 300 ends at 900, so a filler goes at (1200+1000)/2 = 1100.
        If Additional And (toX + spacing - (X - spacing) > spacing * 1.2) Then
            Me.pDrawLeftTie((X + toX) * 0.5) : count += 1
            pts.Add(New Point3d((X + toX) * 0.5, CalloutY, 0))
        End If
        If endDrawn Then pts.Add(New Point3d(toX + spacing, CalloutY, 0)) : count += 1

        Dim calloutAttvalue As String = LazyStringTable.GetString44()

        ' Text starting with either rebar symbol gets the point count in front. This count
        ' includes end lines and the filler. The text must not be blank, since Substring(0, 1)
        ' throws on an empty string.
        If callout.Trim.Substring(0, 1) = Settings_RebarSymbolI Or callout.Trim.Substring(0, 1) = Settings_RebarSymbolM Then
            callout = count.ToString & LazyStringTable.GetString22() & callout
        End If
        Dim CalloutWithText As String
        If TieShapeNAError Then
            CalloutWithText = calloutAttvalue & LazyStringTable.GetString47()
        Else
            ' The part from the marker onward moves into CalloutWithText behind a prefix, and the
            ' callout keeps the trimmed part before it. A suffix is appended when a second marker
            ' is missing.
            If callout.Contains(LazyStringTable.GetString48()) Then
                CalloutWithText = LazyStringTable.GetString49() & callout.Substring(callout.IndexOf(LazyStringTable.GetString48()))
                callout = callout.Substring(0, callout.IndexOf(LazyStringTable.GetString48())).Trim
                If Not CalloutWithText.Contains(LazyStringTable.GetString50()) Then CalloutWithText &= LazyStringTable.GetString51()
            Else
                CalloutWithText = calloutAttvalue
            End If
        End If

        ' A horizontal end callout goes to the first point when the left height is zero, or else
        ' to the last point when the right height is zero. It uses InsertCallout and creates no
        ' BeamCallout.
        If Horz And Me.LeftSection.LeftHeight = 0 Then
            Dim pt As Point3d = pts(0)
            Dim P2D As New Autodesk.AutoCAD.Geometry.Point2d(pt.X, pt.Y)
            Call Callbacks.RebarHelpers.InsertCallout(callout, bendingText, Me.TieBlock.Drawing, P2D, P2D, False, 0, CalloutWithText, False)
            Exit Sub
        ElseIf Horz And Me.RightSection.RightHeight = 0 Then
            Dim pt As Point3d = pts(pts.Count - 1)
            Dim P2D As New Autodesk.AutoCAD.Geometry.Point2d(pt.X, pt.Y)
            Call Callbacks.RebarHelpers.InsertCallout(callout, bendingText, Me.TieBlock.Drawing, P2D, P2D, False, 0, CalloutWithText, True)
            Exit Sub
        Else
            ' The callout uses the middle point: for an odd count, the exact middle; for an even
            ' count, the left one of the two (6 points give index 2).
            If pts.Count > 0 Then
                Dim midPt As Point3d
                If pts.Count Mod 2 = 1 Then
                    midPt = pts(pts.Count \ 2)
                Else
                    midPt = pts(Math.Max(0, pts.Count \ 2 - 1))
                End If
                Dim P2D As New Autodesk.AutoCAD.Geometry.Point2d(midPt.X, midPt.Y)
                ' The last argument lifts the callout by 30% of the tie height plus
                ' BeamCallout.CalloutOffset.
                Dim tieCallout As BeamCallout = BeamCallout.NewCallout(callout, CalloutWithText, bendingText, LazyStringTable.GetString52(), P2D,
                                                       P2D, AlternateCallout And Not My.Settings.AllTieCBottom, False, (Y0 - Y1) * 0.3 + BeamCallout.CalloutOffset)
                AlternateCallout = Not AlternateCallout
                ' Leader points are thinned from both ends: one pair above 2 points, another above
                ' 4, a third above 8. For example, 14 becomes 12, then 10, then 8.
                If pts.Count > 2 Then
                    pts.RemoveAt(0)
                    pts.RemoveAt(pts.Count - 1)
                    If pts.Count > 4 Then
                        pts.RemoveAt(0)
                        pts.RemoveAt(pts.Count - 1)
                        If pts.Count > 8 Then
                            pts.RemoveAt(0)
                            pts.RemoveAt(pts.Count - 1)
                        End If
                    End If
                End If
                tieCallout.LeaderPoints = pts
            End If
        End If

    End Sub

#Region "Public Property"

    ''' <summary>
    ''' Nothing at either end means no pier, and DrawThis then uses the section checks instead.
    ''' </summary>
    Friend ReadOnly Property RightPier() As infoPier
        Get
            Return Me.RightSection.EndPier
        End Get
    End Property
    Friend ReadOnly Property LeftPier() As infoPier
        Get
            Return Me.LeftSection.StartPier
        End Get
    End Property
    Public Function StartX() As Double
        Return Me.LeftSection.StartX
    End Function
    ''' <summary>
    ''' The span ends where the right section starts.
    ''' </summary>
    Public Function EndX() As Double
        Return Me.RightSection.StartX
    End Function

#End Region


End Class
End Namespace
