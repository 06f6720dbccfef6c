' Models one longitudinal bar run in a beam elevation, from its geometry and end treatments
' through to the AutoCAD entities that represent it. A bar is built either from a drawn polyline,
' whose end hooks are read from its shape, or from two points when an existing bar is cut.
' AttachToPolylines and FindSupportPoints collect cut positions and anchors into SplitPositions.
' InitializeFromSources and AddOverlappingRebar attach infoRebar and infoSection data, and the
' first infoRebar supplies diameter, hook and count values for every length calculation. Break
' then cuts the bar at SplitPositions, and DraftThis or DrawThis appends lines, blocks, texts and
' callouts to the current space.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports CyriRa
Imports App.Resources

Namespace RalleVia
Public Class BeamRebar
    Inherits BeamItem

    ''' <summary>
    ''' End treatment of a bar, as sized by GetLengthEnds: None adds no length, Standard90 takes its
    ''' length from RebarItem.pGetStandard90Hook, Anchor takes it from an infoAnchor or from 20
    ''' diameters, and Split uses the longer of two neighbouring bar lengths.
    ''' </summary>
    Friend Enum HookKind
        None = 0
        Standard90 = 1
        Anchor = 2
        Split = 3
    End Enum

    ''' <summary>
    ''' Owning detailing object; FindSurfaceY gives the surface levels, and its top and bottom bar
    ''' lists are what PrevRebar and NextRebar walk.
    ''' </summary>
    Friend Detailing As BeamDetailing
    ''' <summary>
    ''' True for a top bar. It picks which Detailing list holds the bar and flips the sign of every
    ''' inward offset and hook leg, so hooks point down for top bars and up for bottom bars.
    ''' </summary>
    Friend IsAbove As Boolean
    Friend StartPoint As Point3d
    Friend EndPoint As Point3d
    Friend StartHookType As HookKind
    ''' <summary>
    ''' Set only when the matching end becomes Anchor; its Size and IsFixed drive the anchor length
    ''' in GetLengthEnds.
    ''' </summary>
    Friend StartAnchor As infoAnchor
    Friend EndHookType As HookKind
    Friend EndAnchor As infoAnchor

    ' Main parameters
    Friend StartSection As BeamSection
    Friend EndSection As BeamSection
    ''' <summary>
    ''' X coordinates where the bar is to be cut. FindSupportPoints and SplitToMaxLength leave it
    ''' sorted ascending, and Break depends on that order.
    ''' </summary>
    Friend SplitPositions As New List(Of Double)

    ''' <summary>
    ''' Toggled on each cut in BreakItem so that neighbouring pieces alternate, which DrawThis uses
    ''' to shift every other piece further inward.
    ''' </summary>
    Friend IsSecondHalf As Boolean

    ''' <summary>
    ''' Data matched to this bar; only item 0 of each list is read, for diameter, hook presence, bar
    ''' count and section offsets.
    ''' </summary>
    Friend Sections As New List(Of infoSection)
    Friend Rebars As New List(Of infoRebar)

    ''' <summary>
    ''' True for polyline-built bars and for bars matched in AttachToPolylines; only when it is
    ''' False does DrawThis downgrade Standard90 ends that the bar data says have no hook.
    ''' </summary>
    Friend IsMatched As Boolean = False
    ''' <summary>
    ''' True only for bars built from a polyline and for pieces cut from them. Such bars have no
    ''' neighbours, take no section offset, share their Rebars list with their pieces and get a
    ''' surface-based callout offset.
    ''' </summary>
    Private FlagIsGroup As Boolean
    ''' <summary>
    ''' LeftBarChair and RightFlip come from DetermineEndTypes and choose the direction of the hook
    ''' legs in DrawThis and the hook text in RebarParameters.
    ''' </summary>
    Private LeftBarChair As Boolean
    Private RightFlip As Boolean
    ''' <summary>
    ''' Default tag; the polyline constructor replaces it according to where the bar sits between
    ''' the surfaces.
    ''' </summary>
    Private calloutTag2 As String = LazyStringTable.GetString44()

    ''' <summary>
    ''' Reads both end points, both hook types and the two flags from the polyline, then classifies
    ''' the bar's height between the surface levels. If the polyline cannot be read, or the bar is
    ''' not between the levels, it shows a message and throws.
    ''' </summary>
    Public Sub New(ByVal iParent As BeamDetailing, ByVal pline As Polyline)
        IsAbove = True
        FlagIsGroup = True
        Detailing = iParent
        IsMatched = True

        Dim topY As Double
        Dim bottomY As Double
        ' DetermineEndTypes fills its arguments by reference; a False result skips straight to the
        ' error lines at the end.
        If Callbacks.RebarHelpers.DetermineEndTypes(pline, StartPoint, EndPoint, StartHookType, EndHookType, LeftBarChair, RightFlip) Then
            StartX = StartPoint.X
            endX = EndPoint.X
            StartY = StartPoint.Y
            endY = EndPoint.Y

            ' BeamRebar Direction
            Detailing.FindSurfaceY(StartX * 0.5 + endX * 0.5, topY, bottomY)
            ' Ratio of the bar's distance to topY over its distance to bottomY. A negative ratio
            ' means the bar is not between the two levels, and it falls through to the error
            ' below. Example: topY=100, StartY=40, bottomY=10 gives 60/30 = 2, so IsAbove is False
            ' (2 < 2 fails) and the middle tag applies.
            Dim ratio As Double = (topY - StartY) / (StartY - bottomY)
            ' Each accepted ratio sets a tag and returns, so the message and throw run only for a
            ' failed parse or a negative ratio. Example: topY=100, StartY=95, bottomY=10 gives
            ' 5/85 ≈ 0.06, so IsAbove is True and the first tag applies. StartY equal to bottomY
            ' divides by zero, giving infinity and the third tag.
            If Not (ratio < 0) Then
                ' A ratio under 2 means the distance to the top level is less than twice the
                ' distance to the bottom level. In other words, the bar is above the lower third
                ' of the depth.
                IsAbove = ratio < 2
                If ratio <= 0.33333 Then
                    calloutTag2 = LazyStringTable.GetString161()
                    Return
                End If
                If ratio >= 3 Then
                    calloutTag2 = LazyStringTable.GetString162()
                    Return
                End If
                calloutTag2 = LazyStringTable.GetString163()
                Return
            End If
        End If
        Commons.MessageBoxShow(LazyStringTable.GetString164())
        Throw New System.Exception(LazyStringTable.GetString165())
    End Sub

    ''' <summary>
    ''' Used by BreakItem for the piece beyond a cut. Both ends start as Standard90, while
    ''' FlagIsGroup and IsMatched keep their False defaults; the caller overwrites the start and end
    ''' types.
    ''' </summary>
    Friend Sub New(ByVal iParent As BeamDetailing, ByVal startPt As Point3d, ByVal endPt As Point3d, ByVal above As Boolean)
        Detailing = iParent
        StartPoint = startPt
        EndPoint = endPt
        StartX = StartPoint.X
        endX = EndPoint.X
        StartY = StartPoint.Y
        endY = EndPoint.Y
        IsAbove = above
        StartHookType = HookKind.Standard90
        EndHookType = HookKind.Standard90
    End Sub

    ''' <summary>
    ''' Any exception while reading the first infoRebar, such as an empty list, gives False, so a
    ''' bar with no data is treated as non-metric.
    ''' </summary>
    Public ReadOnly Property DiameterInMetric As Boolean
        Get
            Try
                DiameterInMetric = Me.Rebars.Item(0).IsMetric
            Catch ex As System.Exception
                DiameterInMetric = False
            End Try
        End Get
    End Property

    Public ReadOnly Property Diameter As Double
        Get
            Try
                Diameter = Me.Rebars.Item(0).Diameter
            Catch ex As System.Exception
                Diameter = 4 'd10
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The fallback is the Boolean False, not text, and RebarParameters concatenates this value
    ''' into the bar description.
    ''' </summary>
    Public ReadOnly Property DiameterText As Object
        Get
            Try
                DiameterText = Me.Rebars.Item(0).DiameterText
            Catch ex As System.Exception
                DiameterText = False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Walks the top or bottom list while remembering the previous element and returns the one just
    ''' before Me. It returns Nothing when Me is first, and the last element when Me is not in the
    ''' list. Grouped bars always get Nothing.
    ''' </summary>
    Private Function PrevRebar() As BeamRebar
        If FlagIsGroup Then
            PrevRebar = Nothing
        Else
            Dim r1 As BeamRebar = Nothing
            For Each r As BeamRebar In CType(IIf(IsAbove, Me.Detailing.TopBeamRebars, _
                            Me.Detailing.BottomBeamRebars), IEnumerable)
                If r Is Me Then
                    PrevRebar = r1
                    Exit Function
                Else
                    r1 = r
                End If
            Next
            PrevRebar = r1
        End If
    End Function

    ''' <summary>
    ''' Returns the element just after Me, or Nothing when Me is last, is not in the list, or is
    ''' grouped.
    ''' </summary>
    Private Function NextRebar() As BeamRebar
        If FlagIsGroup Then
            NextRebar = Nothing
        Else
            Dim r1 As BeamRebar = Nothing
            For Each r As BeamRebar In CType(IIf(IsAbove, Me.Detailing.TopBeamRebars, _
                            Me.Detailing.BottomBeamRebars), IEnumerable)
                ' Once Me has been seen, r1 is set and the next element returned.
                If r1 IsNot Nothing Then
                    NextRebar = r
                    Exit Function
                Else
                    If r Is Me Then
                        r1 = r
                    End If
                End If
            Next
            NextRebar = Nothing
        End If
    End Function

    ''' <summary>
    ''' Extra length beyond StartPoint; for a Split start the previous bar in the list is the
    ''' comparison bar.
    ''' </summary>
    Private Function GetLengthEndsPrev() As Double
        GetLengthEndsPrev = GetLengthEnds(StartHookType, StartAnchor, PrevRebar())
    End Function

    ''' <summary>
    ''' Returns the length that one end adds beyond its end point, in drawing units. Obj is the
    ''' neighbouring bar and is used only for Split ends.
    ''' </summary>
    Private Function GetLengthEnds(ByVal Type As HookKind, ByVal Anchor As infoAnchor, Optional Obj As BeamRebar = Nothing) As Double
        If Type = HookKind.None Then
            GetLengthEnds = 0

        ElseIf Type = HookKind.Standard90 Then '  Hook length
            ' b and d are seeded with 10 before the call, and the hook length returned is whatever
            ' b holds afterwards.
            Dim b As Double = 10
            Dim d As Double = b
            Dim isHook As Boolean
            RebarItem.pGetStandard90Hook(b, d, Me.Diameter, Me.DiameterInMetric, isHook)
            GetLengthEnds = b

        ElseIf Type = HookKind.Anchor Then
            ' Without an infoAnchor the anchor is 20 diameters, divided by 10 for non-metric data.
            ' Examples: Diameter 16 metric gives 320; Diameter 4 non-metric gives 80/10 = 8.
            Dim mDefaultHookSize As Double
            If Anchor Is Nothing Then
                mDefaultHookSize = 20 * Me.Diameter
                If DiameterInMetric = False Then mDefaultHookSize /= 10
            Else
                ' A fixed anchor's Size is a multiple of the diameter, and otherwise Size is used
                ' directly as a length.
                mDefaultHookSize = Anchor.Size
                If Anchor.IsFixed Then
                    mDefaultHookSize = mDefaultHookSize * Me.Diameter
                    If DiameterInMetric = False Then mDefaultHookSize /= 10
                End If
            End If

            ' DiameterInMetric equal to Settings_Imperial means the bar data and the drawing use
            ' different units, so the length is converted by 25.4. Example: 320 from metric data
            ' in an imperial drawing becomes about 12.6.
            If DiameterInMetric = Commons.Settings_Imperial Then
                If Commons.Settings_Imperial = True Then
                    mDefaultHookSize /= 25.4
                Else
                    mDefaultHookSize *= 25.4
                End If
            End If
            GetLengthEnds = mDefaultHookSize
        Else
            ' A Split end with no bar data takes a fixed 20 (imperial) or 400. Otherwise it takes
            ' the longer of this bar's length and the neighbour's; with no neighbour, Obj falls
            ' back to Me and the result is this bar's own length.
            If Me.Rebars.Count = 0 Then
                GetLengthEnds = IIf(Commons.Settings_Imperial, 20, 400)
            Else
                Dim r As infoRebar = Me.Rebars(0)
                If Obj Is Nothing Then Obj = Me
                GetLengthEnds = Math.Max(Obj.Rebars(0).Length, r.Length)
            End If

        End If
    End Function

    Private Function GetLengthEndsNext() As Double
        GetLengthEndsNext = GetLengthEnds(EndHookType, EndAnchor, NextRebar())
    End Function

    ''' <summary>
    ''' Adds cut points so that no segment between consecutive cuts, with the end extensions
    ''' included, exceeds Commons.MaxLength, and spaces the added cuts evenly. Example: X 0..10000,
    ''' no cuts, zero extensions, MaxLength 6000: 10000/6000 truncates to 1, the remainder raises it
    ''' to 2, and a cut is added at 5000.
    ''' </summary>
    Friend Sub SplitToMaxLength()
        Dim locInts As New List(Of Double)

        '@  calculate the breaks (intermediate cut points) along the X axis
        Dim curX As Double = Me.StartPoint.X
        Dim nextX As Double
        Dim i As Integer
        Dim secLength As Double
        Dim nSecs As Integer
        Dim secStep As Double
        Dim factor As Integer
        Dim maxBarLen As Double = Commons.MaxLength

        ' The loop runs Count+1 times: each existing cut closes one segment, and the last pass
        ' closes the segment that ends at EndPoint plus its end extension.
        For i = 0 To SplitPositions.Count

            If i = SplitPositions.Count Then
                nextX = Me.EndPoint.X + GetLengthEndsNext()
            Else
                nextX = SplitPositions.Item(i)
            End If
            ' The first segment starts before StartPoint by the start extension, so anchors and
            ' laps count toward the length.
            If i = 0 Then curX = curX - GetLengthEndsPrev()

            secLength = nextX - curX
            ' When cuts already exist, each segment gets MaxLength/14 added before the comparison,
            ' so it counts as too long a little earlier; with MaxLength 12000 that is about 857.
            If (SplitPositions.Count > 0) Then _
                secLength += maxBarLen / 14 '  extra max length as preset
            If secLength > maxBarLen Then
                'the section is too long : must break it
                nSecs = CInt(Fix(secLength / maxBarLen))
                ' The piece count is rounded up. Example: 13000 with MaxLength 6000 truncates to
                ' 2, and the 1000 remainder makes it 3 pieces of about 4333.
                If secLength Mod maxBarLen <> 0 Then nSecs += 1
                secStep = secLength / nSecs
                For factor = 1 To nSecs - 1
                    locInts.Add(curX + (factor * secStep))
                Next
            End If
            ' New cuts go into locInts rather than SplitPositions, because the loop still reads
            ' SplitPositions by index and its Count bounds the loop.
            curX = nextX
        Next
        '@  Copy breaks into main collection
        Dim newBreakX As Double

        For Each newBreakX In locInts
            SplitPositions.Add(newBreakX)
        Next
        ' Sorting merges the new cuts into the existing ascending order that Break depends on.
        SplitPositions.Sort()
    End Sub

    ''' <summary>
    ''' Support points at the bar's level that lie well inside its ends become cut positions. Then
    ''' defined anchors at that level within the bar's span turn the nearer end into an Anchor end
    ''' and move that end onto the anchor.
    ''' </summary>
    Friend Sub FindSupportPoints(ByVal lAnchors As List(Of Point3d), _
                           ByVal lDefinedAnchorObjects As List(Of infoAnchor), _
                           Optional ByVal levelY As System.Nullable(Of Double) = Nothing)

        ' AttachToPolylines passes the matched line's Y; other callers default to the bar's start
        ' level.
        If Not levelY.HasValue Then levelY = StartY

        Dim scale As Double
        ' Tolerances scale with units: metric gives a 10 level tolerance and a 100 clearance from
        ' each end, imperial gives 0.5 and 5.
        If Commons.Settings_Imperial Then scale = 1 Else scale = 20
        For Each pt As Point3d In lAnchors
            If Commons.EqualX(pt.Y, levelY.Value, 0.5 * scale) = True Then
                ' Example (metric): StartX 0, endX 8000 keeps support points with X strictly
                ' between 100 and 7900.
                If StartX + (5 * scale) < pt.X Then
                    If pt.X < endX - (5 * scale) Then
                        SplitPositions.Add(pt.X)
                    End If
                End If
            End If
        Next
        SplitPositions.Sort()

        '@  same addition for true anchors
        If Not lDefinedAnchorObjects Is Nothing Then
            For Each anch As infoAnchor In lDefinedAnchorObjects
                If Commons.EqualX(anch.Position.Y, levelY.Value, 0.5 * scale) = True Then
                    Dim X As Double = anch.Position.X
                    If (X + (scale * 0.5) > StartX And _
                         X - (scale * 0.5) < endX) = True Then
                        ' The nearer end takes the anchor. Example: X=1000 on 0..8000 gives 1000 <
                        ' 7000, so the start moves; a point exactly in the middle goes to the end.
                        If (X - StartX) < endX - X Then
                            Me.StartHookType = HookKind.Anchor
                            StartAnchor = anch
                            StartPoint = anch.Position
                            ' StartX is updated with StartPoint, so later overlap checks and
                            ' SplitToMaxLength use the moved end.
                            StartX = StartPoint.X
                        Else
                            Me.EndHookType = HookKind.Anchor
                            EndAnchor = anch
                            EndPoint = anch.Position
                            endX = EndPoint.X
                        End If
                    End If
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Looks for a joined anchor line whose end levels are within 5*scale of this bar's and which
    ''' overlaps it horizontally. The first match supplies the hook types and sets IsMatched.
    ''' Defined anchors near the bar's ends may then become Anchor ends, and supports on the line's
    ''' level become cut positions.
    ''' </summary>
    Friend Sub AttachToPolylines(ByVal lAnchors As List(Of Point3d), _
                           ByVal lDefinedAnchorObjects As List(Of infoAnchor), _
                               ByVal defAnchorLines As List(Of Polyline))
        '@  First check if this rebar lies over one of the joined rebar lines
        Dim cPt1 As Point3d, cPt2 As Point3d, MirrX As Boolean
        Dim cAnchorLine As Polyline
        Dim foundLine As Polyline = Nothing
        Dim L_StartAnchorType As HookKind = StartHookType
        Dim L_EndAnchorType As HookKind = EndHookType

        Dim scale As Double
        If Commons.Settings_Imperial Then scale = 1 Else scale = 20

        For Each cAnchorLine In defAnchorLines
            ' The locals are reset for each candidate because DetermineEndTypes writes them by
            ' reference, so a candidate that fails to match cannot pass its types on to the next.
            L_StartAnchorType = StartHookType
            L_EndAnchorType = EndHookType
            Dim newObj As Polyline = cAnchorLine
            Dim btag2 As Boolean = False
            If Callbacks.RebarHelpers.DetermineEndTypes(newObj, cPt1, cPt2, L_StartAnchorType, L_EndAnchorType, MirrX, btag2) Then
                If Math.Abs(cPt1.Y - StartPoint.Y) < 5 * scale AndAlso Math.Abs(cPt2.Y - EndPoint.Y) < 5 * scale Then
                    If Commons.HorzOverlap(cPt1, cPt2, StartPoint, EndPoint) Then
                        '@  Found
                        foundLine = cAnchorLine
                        IsMatched = True

                        StartHookType = L_StartAnchorType
                        EndHookType = L_EndAnchorType

                        ' Exit For leaves cPt1 and cPt2 holding the matched line's ends, which the
                        ' anchor checks and the FindSupportPoints level below rely on.
                        Exit For
                    End If
                End If
            End If
        Next

        If Not foundLine Is Nothing Then
            '@  CASE Rebar belongs to a joined group ...
            '@  check for defined anchors
            For Each anch As infoAnchor In lDefinedAnchorObjects
                If anch.Position.DistanceTo(StartPoint) <= 5 * scale Then
                    ' For a top bar the anchor must lie below the start point, and for a bottom
                    ' bar at or above it.
                    If (Not IsAbove) Xor anch.Position.Y < StartPoint.Y Then
                        ' The matched line must begin at least 3*scale (60 metric) left of the
                        ' bar's start, and the anchor must sit on the line's level within 0.01.
                        If (StartPoint.X - cPt1.X) >= 3 * scale Then
                            If Commons.EqualX(anch.Position.Y, cPt1.Y, 0.01) = True Then
                                StartHookType = HookKind.Anchor
                                StartAnchor = anch
                            End If
                        End If
                    End If
                ElseIf anch.Position.DistanceTo(EndPoint) <= 5 * scale Then
                    If (Not IsAbove) Xor anch.Position.Y < EndPoint.Y Then
                        ' This mirrors the start check: the matched line must extend at least
                        ' 3*scale past the bar's end.
                        If (-EndPoint.X + cPt2.X) >= 3 * scale Then
                            If Commons.EqualX(anch.Position.Y, cPt2.Y, 0.01) = True Then
                                EndHookType = HookKind.Anchor
                                EndAnchor = anch
                            End If
                        End If
                    End If
                End If
            Next
            '@  Get breaks between the supports
            Me.FindSupportPoints(lAnchors, Nothing, cPt1.Y)

        End If
    End Sub

    ''' <summary>
    ''' Appends only the first global infoRebar that overlaps the bar in X, with tolerance scale,
    ''' and in Y, with -scale. The message appears only when Rebars is still empty afterwards, so a
    ''' bar that already had data shows none.
    ''' </summary>
    Friend Sub AddOverlappingRebar(ByVal globalRebar As List(Of infoRebar))
        Dim rebar As infoRebar = Nothing
        Dim scale As Double
        If Commons.Settings_Imperial Then scale = 1 Else scale = 20
        For Each rebar In globalRebar
            If Commons.HorzOverlap(StartX, endX, rebar.StartX, rebar.endX, scale) AndAlso Commons.HorzOverlap(StartY, endY, rebar.StartY, rebar.endY, -scale) Then
                Rebars.Add(rebar)
                Exit For
            End If
        Next
        If Rebars.Count = 0 Then
            Commons.MessageBoxShow(LazyStringTable.GetString166())
        End If
    End Sub

    ''' <summary>
    ''' Replaces Sections and Rebars with the items FilterMatchingItems selects for this bar.
    ''' Outside DraftMode an empty result raises error 2411 before the lists are touched, so the old
    ''' data stays. In DraftMode empty results are accepted and the lists end up empty.
    ''' </summary>
    Friend Sub InitializeFromSources(ByVal globalRebar As List(Of infoRebar), _
                            ByVal globalSections As List(Of infoSection))

        Dim objXsec As List(Of Object)
        Dim objX As List(Of Object) = Callbacks.RebarHelpers.FilterMatchingItems(Me, globalRebar)
        objXsec = Callbacks.RebarHelpers.FilterMatchingItems(Me, globalSections)

        '@  Load the list of sections below the BeamRebar
        '@  If none is loaded ... ERROR
        If md_Commands.DraftMode = False Then
            If objXsec.Count = 0 Then
                Err.Raise(2411, , LazyStringTable.GetString167())
                Exit Sub
            End If
            If objX.Count = 0 Then
                Err.Raise(2411, , LazyStringTable.GetString168() + _
                        IIf(IsAbove, _
                            LazyStringTable.GetString169(), _
                            LazyStringTable.GetString170()) + LazyStringTable.GetString171())
                Exit Sub
            End If
        End If
        ' New lists are assigned instead of clearing the old ones. BreakItem passes Me.Rebars and
        ' Me.Sections as the sources, and filtering has already finished by this point, so those
        ' source lists are left intact.
        Sections = New List(Of infoSection)
        Rebars = New List(Of infoRebar)

        Dim newColl As Object
        For Each newColl In objXsec
            Sections.Add(CType(newColl, infoSection))
        Next

        For Each newColl In objX
            Rebars.Add(CType(newColl, infoRebar))
        Next

    End Sub

    ''' <summary>
    ''' Cuts from the largest X down, so each cut takes a piece off the right end of Me, which keeps
    ''' shrinking and ends as the leftmost piece. Example: cuts 3000 and 6000 on 0..9000 give
    ''' 6000..9000, then 3000..6000, with Me left as 0..3000. Pieces are added right to left, and
    ''' ByRef lets a Nothing argument come back as a new list.
    ''' </summary>
    Public Function Break(ByRef newRebars As List(Of BeamRebar)) As Object
        If newRebars Is Nothing Then newRebars = New List(Of BeamRebar)

        SplitPositions.Reverse()
        Dim mRebar As BeamRebar
        Dim position As Double
        For Each position In SplitPositions
            mRebar = BreakItem(position)
            newRebars.Add(mRebar)
        Next
        ' This restores SplitPositions to ascending order.
        SplitPositions.Reverse()

        Return newRebars
    End Function

    ''' <summary>
    ''' Length is an X coordinate, not a length, and outside the bar it raises error 2411. The new
    ''' piece runs from the cut to the old end and inherits the end hook and anchor. Me ends at the
    ''' cut, and both sides of the cut become Split.
    ''' </summary>
    Private Function BreakItem(ByVal Length As Double) As BeamRebar
        If Length < Me.StartPoint.X OrElse Length > Me.EndPoint.X Then
            Err.Raise(2411, , LazyStringTable.GetString172())
            Return Nothing
        End If

        Dim cPt1 As Point3d = New Point3d(Length, Me.StartPoint.Y, 0)
        Dim cPt2 As Point3d
        ' The cut is vertical: the new piece starts on StartPoint's level and Me ends on
        ' EndPoint's level, at the same X.
        cPt2 = New Point3d(Length, Me.EndPoint.Y, 0)

        '@  Create new object
        Dim newObj As BeamRebar = New BeamRebar(Me.Detailing, cPt1, Me.EndPoint, Me.IsAbove)

        newObj.StartHookType = HookKind.Split
        newObj.EndAnchor = Me.EndAnchor
        newObj.EndHookType = Me.EndHookType

        ' The new piece takes Me's old value and Me flips. Starting from False, pieces cut from
        ' the right get False, True, False…, so neighbours alternate.
        newObj.IsSecondHalf = Me.IsSecondHalf
        newObj.FlagIsGroup = Me.FlagIsGroup
        Me.IsSecondHalf = Not Me.IsSecondHalf

        '@  Update original (old) object
        Me.EndPoint = cPt2
        Me.EndHookType = HookKind.Split
        Me.EndAnchor = Nothing

        ' Grouped pieces share Me's Rebars list object and tag. A chair flag moves off Me, and the
        ' new piece gets the opposite RightFlip. Non-grouped pieces both re-filter Me's current
        ' data against their new geometry.
        If Me.FlagIsGroup = True Then
            newObj.Rebars = Me.Rebars
            newObj.calloutTag2 = Me.calloutTag2
            If LeftBarChair = True Then
                LeftBarChair = False
                newObj.RightFlip = Not Me.RightFlip
            End If
            newObj.Rebars = Me.Rebars
        Else
            'Load defaults
            newObj.InitializeFromSources(Me.Rebars, Me.Sections)
            InitializeFromSources(Me.Rebars, Me.Sections)

        End If
        Return newObj

    End Function

    ''' <summary>
    ''' Horizontal extent only; hooks, anchors, laps and any slope of the bar are ignored.
    ''' </summary>
    Public ReadOnly Property Length As Object
        Get
            Return EndPoint.X - StartPoint.X
        End Get
    End Property

    ''' <summary>
    ''' Needs StartSection and EndSection to be set. A zero height on the adjoining side gives
    ''' Standard90. Otherwise a top bar more than 0.1 above the section top, or a bottom bar more
    ''' than 0.1 below its bottom, gets Standard90, and any other bar gets Anchor.
    ''' </summary>
    Public Sub AutodetectHooks()

        If StartSection.LeftHeight = 0 Then
            Me.StartHookType = HookKind.Standard90
        Else
            If ((StartPoint.Y - StartSection.LeftTop) > 0.1) And IsAbove Then
                Me.StartHookType = HookKind.Standard90
            ElseIf ((-StartPoint.Y + StartSection.LeftBottom) > 0.1) And Not IsAbove Then
                Me.StartHookType = HookKind.Standard90
            Else
                Me.StartHookType = HookKind.Anchor
            End If
        End If

        If EndSection.RightHeight = 0 Then
            Me.EndHookType = HookKind.Standard90
        Else
            If ((EndPoint.Y - EndSection.RightTop) > 0.1) And IsAbove Then
                Me.EndHookType = HookKind.Standard90
            ElseIf ((-EndPoint.Y + EndSection.RightBottom) > 0.1) And Not IsAbove Then
                Me.EndHookType = HookKind.Standard90
            Else
                Me.EndHookType = HookKind.Anchor

            End If
        End If

    End Sub

    ''' <summary>
    ''' Draws the draft form of the bar: anchor blocks at anchored ends, the bar line for
    ''' non-grouped bars, a length text, break blocks at every cut after SplitToMaxLength, and
    ''' leader lines from each rebar record to the bar.
    ''' </summary>
    Public Sub DraftThis(ByVal mDwg As JTBW_AutoCAD.AcadDrawing)
        Dim space As JTBW_AutoCAD.AcadBlock
        space = New JTBW_AutoCAD.AcadBlock(mDwg.CurSpace(OpenMode.ForRead), mDwg)

        '@  get direction and parameters
        Dim offSet1 As Double
        Dim offSet2 As Double
        ' Grouped bars are drawn on their own line. Others are moved inward by 40 (2 imperial),
        ' and anchored ends are pushed outward by 500 (20).
        If FlagIsGroup = True Then
            offSet1 = 0
        Else
            If Commons.Settings_Imperial Then offSet1 = 2 Else offSet1 = 40
        End If
        If Commons.Settings_Imperial Then offSet2 = 20 Else offSet2 = 500
        Dim ArrowBlockLength As Double
        If Commons.Settings_Imperial Then ArrowBlockLength = 10 Else ArrowBlockLength = 250

        '@  Draft 1 - arrow at the end
        Dim mDwgPt2dA As Point2d
        ' A non-anchored start moves right by offSet1 and toward the beam's inside, which is down
        ' for top bars.
        If StartHookType <> HookKind.Anchor Then
            mDwgPt2dA = New Point2d( _
                    StartPoint.X + offSet1, _
                        StartPoint.Y + IIf(IsAbove, -offSet1, offSet1))
        Else
            mDwgPt2dA = New Point2d( _
                    StartPoint.X - offSet2, StartPoint.Y + IIf(IsAbove, -offSet1, offSet1))

            Dim anch As BlockReference
            anch = space.InsertBlock(Commons.ConvertToFullPath(LazyStringTable.GetString173()), _
                New Point3d(StartPoint.X, mDwgPt2dA.Y, 0), md_Commands.CalloutScale, 0, OpenMode.ForRead, False)
            anch.UpgradeOpen()
            anch.Layer = LazyStringTable.GetString127()
            anch.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 7)
            ' The two points passed lie on a vertical line through the block's insertion point;
            ' top bars also get a second call about the horizontal line at the drawn level.
            Commons.SendCommandMirror(anch, New Point3d(anch.Position.X, anch.Position.Y + 100, 0), anch.Position)

            If IsAbove = True Then
                Commons.SendCommandMirror(anch, New Point3d(mDwgPt2dA.X, mDwgPt2dA.Y, 0), anch.Position)
            End If
        End If

        Dim Tag1_PtB2d As Point2d
        If EndHookType <> HookKind.Anchor Then
            ' The end uses the start's drawn Y, so the draft line is horizontal even when
            ' EndPoint.Y differs from StartPoint.Y.
            Tag1_PtB2d = New Point2d(Me.EndPoint.X - offSet1, mDwgPt2dA.Y)
        Else
            Tag1_PtB2d = New Point2d(Me.EndPoint.X + offSet2, mDwgPt2dA.Y)

            Dim anch As BlockReference
            anch = space.InsertBlock(Commons.ConvertToFullPath(LazyStringTable.GetString173()), _
                    New Point3d(EndPoint.X, mDwgPt2dA.Y, 0), md_Commands.CalloutScale, 0, OpenMode.ForRead, False)
            anch.UpgradeOpen()
            anch.Layer = LazyStringTable.GetString127()
            anch.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 7)

            ' Only the horizontal-axis call is made for the end block; the vertical one made for
            ' the start block is not.
            If IsAbove = True Then
                Commons.SendCommandMirror(anch, New Point3d(mDwgPt2dA.X, mDwgPt2dA.Y, 0), anch.Position)
            End If
        End If

        Dim cLineDwg As Polyline

        ' This writes to the hook fields, so the GetLengthEnds calls later in this method and in
        ' later draws see any downgrade to None.
        If FlagIsGroup = False Then

            If Rebars.Count > 0 Then
                Dim rr As infoRebar = Rebars(0)
                If StartHookType = HookKind.Standard90 Then
                    If rr.HasHook = True Then
                        StartHookType = HookKind.Standard90
                    Else
                        StartHookType = HookKind.None
                    End If
                End If
                If EndHookType = HookKind.Standard90 Then
                    If rr.HasHook = True Then
                        EndHookType = HookKind.Standard90
                    Else
                        EndHookType = HookKind.None
                    End If
                End If
            End If
            Dim DrwgPtF As Point2d
            Dim DrwgPtG As Point2d
            ' Hook legs are 250 long (10 imperial) toward the inside. Without a hook, F equals A
            ' or G equals B, leaving a zero-length segment.
            If StartHookType = HookKind.Standard90 Then
                DrwgPtF = New Point2d(mDwgPt2dA.X, mDwgPt2dA.Y + IIf(IsAbove, -ArrowBlockLength, ArrowBlockLength))
            Else
                DrwgPtF = mDwgPt2dA
            End If
            If EndHookType = HookKind.Standard90 Then
                DrwgPtG = New Point2d(Tag1_PtB2d.X, Tag1_PtB2d.Y + IIf(IsAbove, -ArrowBlockLength, ArrowBlockLength))
            Else
                DrwgPtG = Tag1_PtB2d
            End If
            cLineDwg = New Polyline(4)
            cLineDwg.AddVertexAt(0, DrwgPtF, 0, BeamCallout.LineWidth, BeamCallout.LineWidth)
            cLineDwg.AddVertexAt(1, mDwgPt2dA, 0, BeamCallout.LineWidth, BeamCallout.LineWidth)
            cLineDwg.AddVertexAt(2, Tag1_PtB2d, 0, BeamCallout.LineWidth, BeamCallout.LineWidth)
            cLineDwg.AddVertexAt(3, DrwgPtG, 0, BeamCallout.LineWidth, BeamCallout.LineWidth)

            cLineDwg.Layer = LazyStringTable.GetString29()

            mDwg.CurSpace(OpenMode.ForRead).AppendEntity(cLineDwg)
            mDwg.Transaction.AddNewlyCreatedDBObject(cLineDwg, True)
        End If

        '@  Draft Tag1
        Dim Tag1_Length As Double = mDwgPt2dA.GetDistanceTo(Tag1_PtB2d) + Me.GetLengthEndsPrev() + Me.GetLengthEndsNext()

        Dim Tag1_Details As New DBText
        Tag1_Details.Height = BeamCallout.BaseSize / 5
        ' The text sits 40% of the way from start to end, 1.5 text heights off the line toward the
        ' inside.
        Dim Tag1_alignmentPt As Point3d = _
            New Point3d(0.6 * Me.StartPoint.X + 0.4 * Me.EndPoint.X, _
                        mDwgPt2dA.Y + (IIf(IsAbove, -1, 1) * Tag1_Details.Height) * (3 / 2) _
                            , 0)
        Tag1_Details.Justify = AttachmentPoint.MiddleCenter
        Tag1_Details.Position = Tag1_alignmentPt
        Tag1_Details.AlignmentPoint = Tag1_alignmentPt
        Tag1_Details.TextString = LazyStringTable.GetString174() & Commons.Length2Text(Tag1_Length, False, False, 1)
        Tag1_Details.Layer = LazyStringTable.GetString127()
        Tag1_Details.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 7)
        mDwg.CurSpace(OpenMode.ForRead).AppendEntity(Tag1_Details)
        mDwg.Transaction.AddNewlyCreatedDBObject(Tag1_Details, True)

        '@  Draft Breaks
        SplitToMaxLength()
        For Each position As Double In SplitPositions
            Tag1_alignmentPt = New Point3d(position, mDwgPt2dA.Y, 0)

            Dim breakBlock As BlockReference = _
                space.InsertBlock(Commons.ConvertToFullPath(LazyStringTable.GetString175()), _
                    Tag1_alignmentPt, md_Commands.CalloutScale, 0, OpenMode.ForRead, False)
            breakBlock.UpgradeOpen()
            breakBlock.Layer = LazyStringTable.GetString127()

            If IsAbove = True Then
                Commons.SendCommandMirror(breakBlock, New Point3d(mDwgPt2dA.X, mDwgPt2dA.Y, 0) _
                           , breakBlock.Position)
            End If
            breakBlock.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 7)
        Next

        '@  Draft Tag 2 at the ends
        If FlagIsGroup = False Then
            Dim newColl As Object
            Dim rebarItems As New List(Of Object)
            For Each newColl In Me.Rebars
                rebarItems.Add(newColl)
            Next
            For Each newColl In rebarItems
                Dim iDist As Double
                iDist = CallByName(newColl, LazyStringTable.GetString146(), CallType.Get) + _
                        CallByName(newColl, LazyStringTable.GetString156(), CallType.Get)
                iDist /= 2
                If IsAbove Then
                    Tag1_alignmentPt = New Point3d(iDist, CallByName(newColl, LazyStringTable.GetString176(), CallType.Get) - offSet1, 0)
                Else
                    Tag1_alignmentPt = New Point3d(iDist, CallByName(newColl, LazyStringTable.GetString177(), CallType.Get) + offSet1, 0)
                End If
                Dim newLine As Line
                If iDist > StartPoint.X And iDist < EndPoint.X Then
                    newLine = space.AddLine(Tag1_alignmentPt, New Point3d(iDist, mDwgPt2dA.Y, 0))
                ElseIf Math.Abs(iDist - mDwgPt2dA.X) < Math.Abs(iDist - Tag1_PtB2d.X) Then
                    newLine = space.AddLine(Tag1_alignmentPt, New Point3d(mDwgPt2dA.X, mDwgPt2dA.Y, 0))
                Else
                    newLine = space.AddLine(Tag1_alignmentPt, New Point3d(Tag1_PtB2d.X, Tag1_PtB2d.Y, 0))
                End If
                newLine.UpgradeOpen()
                newLine.Layer = LazyStringTable.GetString127()
                newLine.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, 7)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the callout texts and the cut length. It needs Rebars and, for non-grouped bars,
    ''' Sections to be non-empty. Standard90 and None ends subtract the section offset, Anchor and
    ''' Split ends add their extension, and Standard90 hook lengths go only into hookText. Example:
    ''' 0..6000 with an Anchor start of 320, a Standard90 end and offset 40 gives 6280.
    ''' </summary>
    Private Sub RebarParameters(ByRef barLength As Double, _
                                ByRef longitudinal As String, _
                                ByRef hookText As String, _
                                Optional ByRef stockFlag As String = "")
        Dim sectionOffset As Double
        Dim rr As infoRebar = Me.Rebars(0)
        If Not FlagIsGroup Then
            Dim sec As infoSection = Sections(0)
            ' Top bars use the first section's StartOffset and bottom bars its EndOffset; grouped
            ' bars use none.
            sectionOffset = IIf(IsAbove, sec.StartOffset, sec.EndOffset)
        Else
            sectionOffset = 0
        End If

        hookText = LazyStringTable.GetString44()
        longitudinal = rr.BarCount.ToString + LazyStringTable.GetString22() + Me.DiameterText
        barLength = StartPoint.DistanceTo(EndPoint)

        ' Either hooked end selects the hooked text, and a chair bar has its own variant.
        If EndHookType = HookKind.Standard90 OrElse StartHookType = HookKind.Standard90 Then
            hookText = LazyStringTable.GetString178()
            If LeftBarChair Then _
                hookText = LazyStringTable.GetString179()
        Else
            hookText = LazyStringTable.GetString44()
        End If
        Dim StartExtraLength As Double = GetLengthEndsPrev()
        Dim EndExtraLength As Double = GetLengthEndsNext()

        If StartHookType = HookKind.Standard90 Then
            barLength -= sectionOffset
            hookText += LazyStringTable.GetString180() & Commons.Length2Text(StartExtraLength, False, False, 1)
        ElseIf (StartHookType = HookKind.Anchor) Then
            barLength += StartExtraLength
        ElseIf (StartHookType = HookKind.None) Then
            barLength -= sectionOffset
        Else
            barLength += StartExtraLength
        End If

        If EndHookType = HookKind.Standard90 Then
            barLength -= sectionOffset
            hookText += LazyStringTable.GetString181() & Commons.Length2Text(EndExtraLength, False, False, 1)
        ElseIf (EndHookType = HookKind.Anchor) Then
            barLength += EndExtraLength
        ElseIf (EndHookType = HookKind.None) Then
            barLength -= sectionOffset
        Else
            barLength += EndExtraLength
        End If

        ' This branch is taken when hookText still holds its initial value, which the lines above
        ' leave in place when neither end is Standard90.
        If hookText = LazyStringTable.GetString44() Then
            ' Non-grouped straight bars are rounded with Math.Round's default to-even rule, e.g.
            ' 6279.6 becomes 6280. The length then goes into longitudinal; hooked bars carry it in
            ' hookText instead.
            If Not FlagIsGroup Then
                barLength = Math.Round(barLength)
            End If
            longitudinal += LazyStringTable.GetString182() & Commons.Length2Text(barLength, True, True, 1)
        Else
            hookText += LazyStringTable.GetString183() & Commons.Length2Text(barLength, False, False, 1)
            longitudinal += LazyStringTable.GetString184()
        End If

        ' stockFlag is ByRef and is reset here, so whatever the caller passed in is discarded.
        stockFlag = LazyStringTable.GetString44()
        ' stockFlag flags bars at or over the stock length.
        If barLength >= Commons.MaxLength Then _
            stockFlag += LazyStringTable.GetString185()
    End Sub

    ''' <summary>
    ''' Final drawing, which does nothing when Rebars is empty. It settles the hook types, builds
    ''' the texts via RebarParameters, places a callout over the middle of the bar and appends the
    ''' bar polyline with its hook legs.
    ''' </summary>
    Public Sub DrawThis(ByVal mDwg As JTBW_AutoCAD.AcadDrawing, ByVal collection As Collection)
        If Me.Rebars.Count = 0 Then Exit Sub
        Dim rr As infoRebar = Me.Rebars(0)

        If IsMatched = False Then
            If StartHookType = HookKind.Standard90 Then
                If rr.HasHook = True Then
                    StartHookType = HookKind.Standard90
                Else
                    StartHookType = HookKind.None
                End If
            End If
            If EndHookType = HookKind.Standard90 Then
                If rr.HasHook = True Then
                    EndHookType = HookKind.Standard90
                Else
                    EndHookType = HookKind.None
                End If
            End If
        End If

        '@  Draft Tag1 - single
        Dim barLength As Double
        Dim hookText As String = LazyStringTable.GetString44()
        Dim longitudinal As String = LazyStringTable.GetString186()
        Dim stockFlag As String = LazyStringTable.GetString44()

        Dim LocationSec As infoSection = Nothing
        If Not FlagIsGroup Then LocationSec = Sections(0)

        RebarParameters(barLength, longitudinal, hookText, stockFlag)

        Dim offsetStart As Double
        ' Non-grouped bars sit inward by the larger of BaseSize/3 and the section offset; grouped
        ' bars keep 0 and draw at their own coordinates.
        If Not FlagIsGroup Then
            offsetStart = BeamCallout.BaseSize / 3
            Dim sectionUpDn As Double = IIf(IsAbove, LocationSec.StartOffset, LocationSec.EndOffset)
            If offsetStart < sectionUpDn Then offsetStart = sectionUpDn
        End If
        Dim offSet1 As Double = 0
        ' Alternate pieces sit a further 40 (3 imperial) inward, so lapping pieces do not draw
        ' over each other.
        If IsSecondHalf Then offSet1 = IIf(Commons.Settings_Imperial, 3, 40)
        Dim anchorLen_Start As Double = GetLengthEndsPrev()
        Dim anchorLen_End As Double = GetLengthEndsNext()

        Dim height As Double = IIf(IsAbove, -offsetStart - offSet1, offsetStart + offSet1)
        Dim DrwgPt As Point2d
        ' Split and Anchor ends extend outward by their length, and other ends pull in by
        ' offsetStart. Example: a Split start at X 3000 with a 400 lap is drawn from 2600.
        If StartHookType = HookKind.Split Or StartHookType = HookKind.Anchor Then
            DrwgPt = New Point2d(StartPoint.X - anchorLen_Start, StartPoint.Y + height)
        Else
            DrwgPt = New Point2d(StartPoint.X + offsetStart, StartPoint.Y + height)
        End If

        Dim DrwgPtB As Point2d
        If EndHookType = HookKind.Anchor Or EndHookType = HookKind.Split Then
            DrwgPtB = New Point2d(EndPoint.X + anchorLen_End, DrwgPt.Y)
        Else
            DrwgPtB = New Point2d(EndPoint.X - offsetStart, DrwgPt.Y)
        End If

        ' The callout spans the middle 60% of the drawn bar: drawn ends at 0 and 1000 give 200 to
        ' 800.
        Dim Tag1_PtA2d As New Point2d(DrwgPt.X * 0.8 + DrwgPtB.X * 0.2, DrwgPt.Y)
        Dim Tag1_PtB2d As New Point2d(DrwgPt.X * 0.2 + DrwgPtB.X * 0.8, DrwgPt.Y)

        ' For grouped bars the callout offset adds the gap from the bar to the top level (top
        ' bars) or to the bottom level (bottom bars) at the callout's midpoint. Non-grouped bars
        ' pass NaN instead of a computed offset.
        If FlagIsGroup Then
            Dim horizontal As Double = BeamCallout.CalloutOffset
            Dim yoffset As Double
            Dim yoffset_limit As Double
            Detailing.FindSurfaceY(Tag1_PtA2d.X * 0.5 + Tag1_PtB2d.X * 0.5, yoffset, yoffset_limit)
            If IsAbove = True Then
                horizontal = horizontal + (yoffset - StartY)
            Else
                horizontal = horizontal + (StartY - yoffset_limit)
            End If
            BeamCallout.NewCallout(longitudinal, stockFlag, hookText, LazyStringTable.GetString52(), Tag1_PtA2d, Tag1_PtB2d, IsAbove, False, horizontal)
        Else
            BeamCallout.NewCallout(longitudinal, stockFlag, hookText, LazyStringTable.GetString52(), Tag1_PtA2d, Tag1_PtB2d, IsAbove, False, Double.NaN)
        End If

        Dim pt1 As Point2d
        Dim pt2 As Point2d

        If StartHookType = HookKind.Standard90 Then
            If FlagIsGroup Then
                ' Grouped bars set the start leg direction by RightFlip and the end leg by
                ' RightFlip Xor LeftBarChair, while non-grouped bars set both by IsAbove.
                pt1 = New Point2d(DrwgPt.X, DrwgPt.Y + IIf(RightFlip, -anchorLen_Start, anchorLen_Start))
            Else
                pt1 = New Point2d(DrwgPt.X, DrwgPt.Y + IIf(IsAbove, -anchorLen_Start, anchorLen_Start))
            End If
        Else
            pt1 = DrwgPt
        End If
        If EndHookType = HookKind.Standard90 Then
            If FlagIsGroup Then
                pt2 = New Point2d(DrwgPtB.X, DrwgPtB.Y + IIf(RightFlip Xor LeftBarChair, -anchorLen_End, anchorLen_End))
            Else
                pt2 = New Point2d(DrwgPtB.X, DrwgPtB.Y + IIf(IsAbove, -anchorLen_End, anchorLen_End))
            End If
        Else
            pt2 = DrwgPtB
        End If

        ' The vertices run start leg, start corner, end corner, end leg; an end without a hook
        ' repeats its corner point.
        Dim rebarPolyline As New Polyline(4)
        rebarPolyline.AddVertexAt(0, pt1, 0, BeamCallout.LineWidth, BeamCallout.LineWidth)
        rebarPolyline.AddVertexAt(1, DrwgPt, 0, BeamCallout.LineWidth, BeamCallout.LineWidth)
        rebarPolyline.AddVertexAt(2, DrwgPtB, 0, BeamCallout.LineWidth, BeamCallout.LineWidth)
        rebarPolyline.AddVertexAt(3, pt2, 0, BeamCallout.LineWidth, BeamCallout.LineWidth)

        ' This layer differs from the one DraftThis uses for its bar line.
        rebarPolyline.Layer = LazyStringTable.GetString30()
        mDwg.CurSpace(OpenMode.ForRead).AppendEntity(rebarPolyline)
        mDwg.Transaction.AddNewlyCreatedDBObject(rebarPolyline, True)
    End Sub
End Class
End Namespace
