' Helpers for rebar drawing commands: they read hook kinds from a polyline's end segments, parse a
' rebar label into count, bar size and spacing, insert a callout block and fill its attributes,
' and compare or filter objects whose properties are read late-bound by names from
' LazyStringTable. The routines share no fields of their own; they read settings from Commons and
' RalleVia. DetermineEndTypes and ParseRebarText return their results through ByRef parameters.
' DetermineEndTypes also keeps an incoming Anchor hook kind.
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Microsoft.VisualBasic.CompilerServices
Imports App.Resources
Imports CyriRa

Namespace Callbacks
Module RebarHelpers
    ''' <summary>
    ''' Returns False only when no segment counts as horizontal. This includes polylines with fewer
    ''' than two vertices, where the loop never runs. On True, segmentStart and segmentEnd hold the
    ''' first horizontal segment.
    ''' </summary>
    Public Function DetermineEndTypes(pline As Polyline, ByRef segmentStart As Point3d, ByRef segmentEnd As Point3d, ByRef startType As RalleVia.BeamRebar.HookKind, ByRef endType As RalleVia.BeamRebar.HookKind, ByRef reversed As Boolean, Optional ByRef startUp As Boolean = False) As Boolean
        Dim index As Integer
        index = 0
        ' A segment is horizontal when EqualX with 0.01 finds the Y values alike but the X values
        ' not alike, so a zero-length segment is skipped.
        While index <= pline.NumberOfVertices - 2
            segmentStart = pline.GetPoint3dAt(index)
            segmentEnd = pline.GetPoint3dAt(index + 1)
            If Commons.EqualX(segmentStart.Y, segmentEnd.Y, 0.01) AndAlso Not Commons.EqualX(segmentStart.X, segmentEnd.X, 0.01) Then Exit While
            index += 1
        End While
        If index > pline.NumberOfVertices - 2 Then
            DetermineEndTypes = False
            Exit Function
        End If

        reversed = False
        Dim firstStart As Point3d
        Dim firstEnd As Point3d
        firstStart = pline.GetPoint3dAt(0)
        firstEnd = pline.GetPoint3dAt(1)
        ' A first segment that is not vertical clears the start hook, unless it is an Anchor. A
        ' vertical first segment that is too short leaves startType as passed in.
        If Not Commons.EqualX(firstStart.X, firstEnd.X, 0.01) Then
            If startType <> RalleVia.BeamRebar.HookKind.Anchor Then
                startType = RalleVia.BeamRebar.HookKind.None
            End If
        Else
            ' The minimum hook leg is 5 drawing units in imperial settings and 100 otherwise.
            ' startUp is True when the free end lies below the bar, for example (0,0) to (0,200).
            If firstStart.DistanceTo(firstEnd) > IIf(Commons.Settings_Imperial, 5, 100) Then
                startType = RalleVia.BeamRebar.HookKind.Standard90
                startUp = firstStart.Y < firstEnd.Y
            End If
        End If

        Try
            Dim lastStart As Point3d
            Dim lastEnd As Point3d
            lastStart = pline.GetPoint3dAt(pline.NumberOfVertices - 2)
            lastEnd = pline.GetPoint3dAt(pline.NumberOfVertices - 1)
            ' The last segment follows the same rules as the first, but with the end hook.
            If Not Commons.EqualX(lastStart.X, lastEnd.X, 0.01) Then
                If endType <> RalleVia.BeamRebar.HookKind.Anchor Then
                    endType = RalleVia.BeamRebar.HookKind.None
                End If
            Else
                If lastStart.DistanceTo(lastEnd) > IIf(Commons.Settings_Imperial, 5, 100) Then
                    endType = RalleVia.BeamRebar.HookKind.Standard90
                    If startType <> RalleVia.BeamRebar.HookKind.None Then
                        ' The XOR is True only when the two hooks point to opposite sides. If the
                        ' first leg rises toward the bar and the last leg falls away from it, both
                        ' terms are True and reversed is False; if both legs rise, one term flips
                        ' and reversed is True.
                        reversed = (firstStart.Y < firstEnd.Y) Xor (lastStart.Y > lastEnd.Y)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        DetermineEndTypes = True
    End Function

    ''' <summary>
    ''' Gives -1, 0 or 1 by comparing one late-bound property on both objects with VB's Object
    ''' operators. It reads the property up to four times.
    ''' </summary>
    Public Function CompareLateBound(first As Object, second As Object) As Integer
        If CallByName(first, LazyStringTable.GetString146(), CallType.Get) < CallByName(second, LazyStringTable.GetString146(), CallType.Get) Then
            CompareLateBound = -1
        ElseIf CallByName(first, LazyStringTable.GetString146(), CallType.Get) > CallByName(second, LazyStringTable.GetString146(), CallType.Get) Then
            CompareLateBound = 1
        Else
            CompareLateBound = 0
        End If
    End Function

    Public Sub InsertCallout(noteText As String, scheduleText As String, drawing As JTBW_AutoCAD.AcadDrawing, fromPoint As Point2d, toPoint As Point2d, above As Boolean, Optional offset As Double = Double.NaN, Optional extraNote As String = "", Optional toRight As Boolean = False)
        ' NaN marks an omitted offset, so an explicit 0 can still select the level placement
        ' below.
        If Double.IsNaN(offset) Then offset = RalleVia.BeamCallout.CalloutOffset

        Dim anchorPoint As Point3d
        ' The anchor lies 40% of the way from fromPoint toward toPoint in X and keeps fromPoint's
        ' Y. For example, X values 0 and 100 give 40.
        anchorPoint = New Point3d(fromPoint.X * 0.6 + toPoint.X * 0.4, fromPoint.Y, 0)
        Dim insertPoint As Point3d
        ' With zero offset the callout stays level, half of CalloutOffset to the side; otherwise it
        ' moves 12 scaled units sideways and offset up or down.
        If offset = 0 Then
            insertPoint = New Point3d(anchorPoint.X + IIf(toRight, 1, -1) * RalleVia.BeamCallout.CalloutOffset * 0.5, anchorPoint.Y, 0)
        Else
            insertPoint = New Point3d(anchorPoint.X + IIf(toRight, 12, -12) * RalleVia.md_Commands.CalloutScale, anchorPoint.Y + IIf(above, offset, -offset), 0)
        End If

        Dim space As JTBW_AutoCAD.AcadBlock
        Dim blockPath As String
        Dim blockRef As BlockReference
        space = New JTBW_AutoCAD.AcadBlock(drawing.CurSpace(OpenMode.ForRead), drawing)
        blockPath = Commons.ConvertToFullPath(LazyStringTable.GetString147())
        ' The block is inserted at CalloutScale with zero rotation. Its actual Position is used
        ' below, so the dynamic offsets are measured from where it really landed.
        blockRef = space.InsertBlock(blockPath, insertPoint, RalleVia.md_Commands.CalloutScale, 0, OpenMode.ForWrite, False)
        Dim callout As JTBW_AutoCAD.AcadBlockReference
        callout = New JTBW_AutoCAD.AcadBlockReference(blockRef, drawing)

        ' This is set only when the callout sits left of its anchor. With positive offset and
        ' scale, that happens exactly when toRight is False.
        If anchorPoint.X > insertPoint.X Then callout.GetDynProp(LazyStringTable.GetString148(), CShort(1))
        ' These two dynamic values are the anchor's offset from the block, so the callout reaches
        ' back to the anchor point.
        callout.GetDynProp(LazyStringTable.GetString149(), anchorPoint.X - blockRef.Position.X)
        callout.GetDynProp(LazyStringTable.GetString150(), anchorPoint.Y - blockRef.Position.Y)
        callout.GetAtts(LazyStringTable.GetString151(), noteText)
        callout.GetAtts(LazyStringTable.GetString152(), extraNote)
        callout.GetAtts(LazyStringTable.GetString153(), LazyStringTable.GetString44())
        callout.GetAtts(LazyStringTable.GetString117(), RalleVia.md_Commands.BeamLabel)
        callout.GetAtts(LazyStringTable.GetString154(), scheduleText)
        ' Fitting runs last because it follows the attribute text set just above.
        Commons.FitRebarCallout(callout)
    End Sub

    ''' <summary>
    ''' All numeric outputs are reset first. Any value that cannot be found stays 0.
    ''' </summary>
    Public Sub ParseRebarText(text As String, ByRef count As Integer, ByRef barSize As Double, ByRef spacing As Double, ByRef metric As Boolean)
        count = 0
        spacing = 0
        barSize = 0
        Dim position As Integer
        position = text.IndexOf(LazyStringTable.GetString48())
        ' A separator at index 0 is ignored. Otherwise spacing comes from the text after it,
        ' skipping one character.
        If position > 0 Then spacing = Commons.ValX(text.Substring(position + 1), True)
        metric = False
        position = text.IndexOf(Commons.Settings_RebarSymbolI)
        ' The imperial symbol is tried first. metric stays True even if the metric symbol is also
        ' absent.
        If position < 0 Then
            metric = True
            position = text.IndexOf(Commons.Settings_RebarSymbolM)
        End If
        If position < 0 Then
            position = text.IndexOf(LazyStringTable.GetString48())
            ' Without either symbol, only a count is read, from the text before the separator.
            If position > 0 Then count = CInt(Val(text.Substring(0, position)))
        Else
            count = CInt(Val(text.Substring(0, position)))
            ' Val reads only the leading number. As a result, trailing spacing text after the bar
            ' size does not change barSize.
            barSize = Val(text.Substring(position + 1))
        End If
    End Sub

    ''' <summary>
    ''' Collects items related to target in up to four stages. The later fallback stages run only
    ''' while the list is still empty, and the result can still be empty.
    ''' </summary>
    Public Function FilterMatchingItems(target As Object, items As Object) As List(Of Object)
        Dim matches As List(Of Object)
        Dim item As Object
        matches = New List(Of Object)
        For Each item In items
            ' First pass: target's first property must not exceed the item's upper property, and
            ' target's shared property must be at least the item's.
            If CallByName(target, LazyStringTable.GetString146(), CallType.Get) <= CallByName(item, LazyStringTable.GetString155(), CallType.Get) AndAlso CallByName(target, LazyStringTable.GetString156(), CallType.Get) >= CallByName(item, LazyStringTable.GetString156(), CallType.Get) Then
                matches.Add(item)
            End If
        Next

        For Each item In items
            ' The late-bound Commons call may take its arguments ByRef. After it returns, copyBack
            ' flags each argument that was passed ByRef, and that argument's value is written back
            ' to its property.
            Dim args As Object() = {CallByName(target, LazyStringTable.GetString146(), CallType.Get), CallByName(target, LazyStringTable.GetString158(), CallType.Get), CallByName(item, LazyStringTable.GetString155(), CallType.Get), CallByName(item, LazyStringTable.GetString156(), CallType.Get)}
            Dim copyBack As Boolean() = {True, True, True, True}
            Dim result As Object = NewLateBinding.LateGet(Nothing, GetType(Commons), LazyStringTable.GetString157(), args, Nothing, Nothing, copyBack)
            If copyBack(0) Then CallByName(target, LazyStringTable.GetString146(), CallType.Let, args(0))
            If copyBack(1) Then CallByName(target, LazyStringTable.GetString158(), CallType.Let, args(1))
            If copyBack(2) Then CallByName(item, LazyStringTable.GetString155(), CallType.Let, args(2))
            If copyBack(3) Then CallByName(item, LazyStringTable.GetString156(), CallType.Let, args(3))
            ' Items passing both this pass and the first one are added twice.
            If CBool(result) Then
                matches.Add(item)
            End If
        Next

        If matches.Count = 0 Then
            ' The first item whose property is below target's is taken. The methods named from the
            ' string table are called on the collection before and after the scan.
            CallByName(items, LazyStringTable.GetString159(), CallType.Method)
            For Each item In items
                If CallByName(item, LazyStringTable.GetString146(), CallType.Get) < CallByName(target, LazyStringTable.GetString146(), CallType.Get) Then
                    matches.Add(item)
                    Exit For
                End If
            Next

            CallByName(items, LazyStringTable.GetString160(), CallType.Method)
        End If

        ' The last resort is the first item whose property is strictly greater. An item with an
        ' equal value never matches here.
        If matches.Count = 0 Then
            For Each item In items
                If CallByName(item, LazyStringTable.GetString146(), CallType.Get) > CallByName(target, LazyStringTable.GetString146(), CallType.Get) Then
                    matches.Add(item)
                    Exit For
                End If
            Next
        End If
        Return matches
    End Function

End Module
End Namespace
