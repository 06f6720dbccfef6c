' Runs an AutoCAD command that finds beam callout blocks and either drafts or details the beam
' geometry inside each callout's window. The command checks the version and the license, then
' shows a dialog; its answer picks draft or detail mode and is stored in DraftMode before
' ProcessBeams runs. ProcessBeams prompts for callouts and hands each one to Process_Beam in its
' own transaction, with a progress bar. Process_Beam window-selects the area below and right of
' the callout, and GetInfo sorts what it finds by layer and block name. ProcessDraft or
' ProcessDetail then pass those lists to BeamDetailing.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Windows.Forms
Imports ThisApplication = Autodesk.AutoCAD.ApplicationServices.Application

Imports FENROTOR_World
Imports JTBW_AutoCAD
Imports JTBW_AutoCAD.Commons1
Imports JTBW_AutoCAD.Commons2
Imports Toolbox
Imports CyriRa
Imports CyriRa.Commons
Imports RalleVia.BeamDetailing
Imports Callbacks
Imports App.Resources

Namespace RalleVia
Public Class md_Commands

    ''' <summary>
    ''' Read by GetInfo to choose how loose lines are handled, so it must be set before ProcessBeams
    ''' runs; cmdDETAIL_BEAM sets it together with the DraftRun argument.
    ''' </summary>
    Friend Shared DraftMode As Boolean
    ''' <summary>
    ''' Shared state rewritten for each beam by Process_Beam from the callout's attribute, and
    ''' copied to BeamCallout.CalloutScale.
    ''' </summary>
    Friend Shared CalloutScale As Double = 1
    ''' <summary>
    ''' Rewritten for each beam from a callout attribute, with a fallback string when the attribute
    ''' holds one particular value.
    ''' </summary>
    Friend Shared BeamLabel As String = LazyStringTable.GetString52()

    ''' <summary>
    ''' Returns True only when the system variable's value exists, its first four characters parse
    ''' as a number, and that number is at most maxversion; otherwise it returns False.
    ''' </summary>
    Public Shared Function ValidCadVersion(ByVal maxversion As Double) As Boolean
        Dim reply As Boolean = False
        Dim version As Object = Core.Application.GetSystemVariable(LazyStringTable.GetString103())
        Dim versionNumber As Double
        If Not version Is Nothing Then
            ' Only the leading four characters are parsed; for example, text starting with "24.3"
            ' gives 24.3, which passes a 25.1 limit, while "26.0" fails it.
            If Double.TryParse(version.ToString.Substring(0, 4), versionNumber) Then
                If versionNumber <= maxversion Then reply = True
            End If
        End If
        Return reply
    End Function

    <CommandMethod("JTBWPLUGINS", "JTBW_DETAILBEAM", CommandFlags.Modal)>
    Public Shared Sub cmdDETAIL_BEAM()

        ' Versions above 25.1 get an information box, and the command stops before the license
        ' check or the dialog.
        If Not ValidCadVersion(25.1) Then
            MessageBox.Show(LazyStringTable.GetString104(), LazyStringTable.GetString105(), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Dim bEmpty As Boolean = False
        Dim iEmpty As Integer = 0
        ' The two locals are only passed to the license check; the command goes on only when its
        ' result equals strValidLicense.
        If Not LNum.CheckLicenseOrTrial(bEmpty, iEmpty, False) = strValidLicense Then Exit Sub

        'Show form
        Select Case ThisApplication.ShowModalDialog(New TieInsertDialog)
            ' Cancel does nothing. Yes runs the ProcessDraft path and No runs the ProcessDetail
            ' path.
            Case DialogResult.Cancel
            ' DraftMode is set before ProcessBeams because GetInfo reads the shared field, not the
            ' argument.
            Case DialogResult.Yes : DraftMode = True : ProcessBeams(True)
            Case DialogResult.No : DraftMode = False : ProcessBeams(False)
        End Select

    End Sub

    ''' <summary>
    ''' Collects the selected callouts and processes each one, so one bad beam neither stops the
    ''' loop nor undoes the beams already done.
    ''' </summary>
    Friend Shared Sub ProcessBeams(ByVal DraftRun As Boolean)

        ' The outer transaction only backs the selection filter and the AcadDrawing; each beam
        ' commits in its own transactions inside Process_Beam.
        Using tr As Transaction = NewTrans(Nothing)
            Dim oDrawing As AcadDrawing = New AcadDrawing(ThisDatabase, tr)
            ' Paired with MessageboxRelease after the commit; an error caught in the outer Try
            ' still reaches the release.
            MessageBoxSuppress()
            Try
                Dim oFilterType(-1) As TypedValue
                oFilterType = CreateSelectBlockFilter(LazyStringTable.GetString106(), oFilterType, oDrawing)
                Dim selfilter As SelectionFilter = New SelectionFilter(oFilterType)
                Dim opts As PromptSelectionOptions = New PromptSelectionOptions()
                opts.MessageForAdding = LazyStringTable.GetString107()
                opts.RejectObjectsOnLockedLayers = False

                Dim oResult As PromptSelectionResult = ThisEditor.GetSelection(opts, selfilter)

                'Loop Through each Selected beam callout
                If oResult.Status = PromptStatus.OK Then
                    ' The progress dialog is modeless so the loop can keep running while it is
                    ' shown and CancelClicked can be polled.
                    Dim oProgress As ProgressionBarX = New ProgressionBarX(Nothing)
                    ThisApplication.ShowModelessDialog(oProgress.DisplayForm)
                    Dim iTotalItems As Integer = oResult.Value.GetObjectIds.Count
                    Dim iCurrentItem As Integer
                    For Each oID As ObjectId In oResult.Value.GetObjectIds
                        iCurrentItem += 1
                        ' Reports halfway through the current item before it runs; with 4
                        ' callouts, item 1 shows CInt(12.5) = 12 (banker's rounding), then 25 once
                        ' it is done.
                        oProgress.Running(LazyStringTable.GetString108(), CInt((iCurrentItem - 0.5) / iTotalItems * 100))
                        ' An error outside Process_Beam's own Try is reported, and the next beam follows.
                        Try
                            Process_Beam(oID, DraftRun)
                        Catch ex As System.Exception
                            ThisEditor.WriteMessage(LazyStringTable.GetString109() & Err.Description & LazyStringTable.GetString110())
                        End Try
                        oProgress.Running(LazyStringTable.GetString108(), CInt(iCurrentItem / iTotalItems * 100))
                        ' Cancel is checked only after a beam finishes, so the current beam is
                        ' never cut short.
                        If oProgress.CancelClicked Then Exit For
                    Next : oProgress.Close()
                End If
            Catch ex As System.Exception
                ThisEditor.WriteMessage(LazyStringTable.GetString109() & Err.Description & LazyStringTable.GetString110())
            End Try
            ' Commits even when the outer Try caught an error.
            tr.Commit()
            MessageboxRelease(LazyStringTable.GetString111())
        End Using
    End Sub

    ''' <summary>
    ''' Reads the callout's size and attributes, window-selects the beam area, and runs draft or
    ''' detail in a nested transaction whose failure is reported without dropping the outer one.
    ''' </summary>
    Private Shared Sub Process_Beam(ByVal beamID As ObjectId, ByVal DraftRun As Boolean)

        Using tr As Transaction = NewTrans(Nothing)
            Dim oDrawing As AcadDrawing = New AcadDrawing(ThisDatabase, tr)
            Dim oBeamCallout As New AcadBlockReference(oDrawing.Transaction.GetObject(beamID, OpenMode.ForRead), oDrawing)
            Dim ptBeamCallout As Point3d = oBeamCallout.BlockReference.Position
            ' Half of this dynamic property is the horizontal reach and the second property is the
            ' full downward reach; for example, 40 and 30 give Dx = 20 and Dy = 30.
            Dim Dx As Double = oBeamCallout.GetDynProp(LazyStringTable.GetString53(), Nothing) / 2
            Dim Dy As Double = oBeamCallout.GetDynProp(LazyStringTable.GetString112(), Nothing)

            oBeamCallout.GetAtts(LazyStringTable.GetString113(), LazyStringTable.GetString114())
            oBeamCallout.GetAtts(LazyStringTable.GetString115(), LazyStringTable.GetString114())
            ' Val returns 0 for text that does not start with a number, so the fallback below
            ' turns an empty or non-numeric scale into 1.
            CalloutScale = Val(oBeamCallout.GetAttString(LazyStringTable.GetString116()))
            BeamLabel = oBeamCallout.GetAttString(LazyStringTable.GetString117())
            If BeamLabel = LazyStringTable.GetString44() Then
                BeamLabel = LazyStringTable.GetString118()
            End If

            If CalloutScale <= 0 Then CalloutScale = 1
            ' Set after the fallback, so BeamCallout.CalloutScale is never zero or negative.
            BeamCallout.CalloutScale = CalloutScale

            ' The opposite corner of the selection window, below and to the right; with the
            ' callout at (100,50) and Dx = 20, Dy = 30, it is (120,20).
            Dim ptStart As Point3d = New Point3d(ptBeamCallout.X + Dx, ptBeamCallout.Y - Dy, ptBeamCallout.Z)

            Dim opts As PromptSelectionOptions = New PromptSelectionOptions()

            ' Zooms to the window first, because AutoCAD's window selection only finds objects
            ' visible on screen; for the example, the view spans (100,20) to (120,50).
            ThisApplication.AcadApplication.ZoomWindow(New Double() {ptBeamCallout.X, ptStart.Y, 0}, _
                                                      New Double() {ptStart.X, ptBeamCallout.Y, 0})

            Dim oResult As PromptSelectionResult = ThisEditor.SelectWindow(ToUCS(ptBeamCallout), ToUCS(ptStart))

            ' Restores the user's view once the selection is done.
            ThisApplication.AcadApplication.ZoomPrevious()

            If oResult.Status = PromptStatus.OK Then
                ThisEditor.WriteMessage(LazyStringTable.GetString121() & oResult.Value.Count.ToString & LazyStringTable.GetString122())
                Try
                    ' Because tr2 is nested, an exception disposes it uncommitted, which aborts
                    ' every erase and new object from GetInfo and drafting; tr and the callout
                    ' stay usable for the error write-back.
                    Using tr2 As Transaction = NewTrans(Nothing)
                        Dim oDrawing2 As AcadDrawing = New AcadDrawing(ThisDatabase, tr2)
                        If DraftRun Then
                            ProcessDraft(oResult.Value, ptBeamCallout, ptStart, oDrawing2)
                        Else
                            ProcessDetail(oResult.Value, ptBeamCallout, ptStart, oDrawing2)
                        End If
                        tr2.Commit()
                    End Using
                Catch ex As System.Exception
                    ' Err.Description is used here; in this block it reflects the caught
                    ' exception.
                    ThisEditor.WriteMessage(LazyStringTable.GetString123() & Err.Description & LazyStringTable.GetString110())
                    MessageBoxShow(LazyStringTable.GetString124() & Err.Description)
                    If DraftRun Then
                        ' The error text goes to GetAtts under the attribute that matches the
                        ' mode, the same attribute set at the start of this method.
                        oBeamCallout.GetAtts(LazyStringTable.GetString113(), LazyStringTable.GetString125() & Err.Description & LazyStringTable.GetString110())
                    Else
                        oBeamCallout.GetAtts(LazyStringTable.GetString115(), LazyStringTable.GetString125() & Err.Description & LazyStringTable.GetString110())
                    End If
                End Try
            End If
            ' Commits the callout changes, including the error text written after a failed run.
            tr.Commit()
        End Using
    End Sub


    ''' <summary>
    ''' Sorts a selection set into one boundary polyline, lists of typed block references, and level
    ''' polylines. In draft mode it may also erase some lines, and with EraseUnknowns it erases some
    ''' other entities.
    ''' </summary>
    Private Shared Sub GetInfo(ByVal oSS As SelectionSet, _
                               ByVal oAcadDrawing As AcadDrawing, _
                               ByRef oBounds As Polyline, _
                               ByRef oPiers As List(Of AcadBlockReference), _
                               ByRef oTies As List(Of AcadBlockReference), _
                               ByRef oRebars As List(Of AcadBlockReference), _
                               ByRef oSections As List(Of AcadBlockReference), _
                               ByRef oBreaks As List(Of AcadBlockReference), _
                               ByRef oAnchors As List(Of AcadBlockReference), _
                               ByRef oLevels As List(Of Polyline), _
                               Optional ByVal EraseUnknowns As Boolean = True)

        ' The ByRef lists are always replaced with new empty ones, so the lists the caller built
        ' are discarded.
        oBounds = Nothing
        oPiers = New List(Of AcadBlockReference)
        oTies = New List(Of AcadBlockReference)
        oRebars = New List(Of AcadBlockReference)
        oSections = New List(Of AcadBlockReference)
        oBreaks = New List(Of AcadBlockReference)
        oAnchors = New List(Of AcadBlockReference)
        oLevels = New List(Of Polyline)

        Dim oPline As Polyline
        Dim oLine As Line = Nothing
        Dim sLayer As String
        For Each oObjectId As ObjectId In oSS.GetObjectIds
            Dim oEnt As Entity = oAcadDrawing.Transaction.GetObject(oObjectId, OpenMode.ForRead)
            oLine = Nothing
            ' Polylines are used as found; Lines are only looked at when the entity is not a
            ' polyline.
            oPline = TryCast(oEnt, Polyline)

            If IsNothing(oPline) Then
                oLine = TryCast(oEnt, Line)
            End If

            sLayer = oEnt.Layer.ToUpper

            ' Layer names are compared upper-cased; a Line on the boundary layer is never
            ' converted and goes on to the block/unknown branch.
            If sLayer <> LazyStringTable.GetString126() AndAlso Not oLine Is Nothing AndAlso _
               (sLayer = LazyStringTable.GetString23() Or sLayer = LazyStringTable.GetString24() Or sLayer = LazyStringTable.GetString127()) Then
                ' In draft mode, lines on layer 127 are erased rather than kept as levels.
                If DraftMode Then
                    If sLayer = LazyStringTable.GetString23() Or sLayer = LazyStringTable.GetString24() Then
                        ' The converted polyline exists only in memory and is never added to the
                        ' database; it only copies the line's end points and layer.
                        oPline = New Polyline(2)
                        oPline.AddVertexAt(0, New Point2d(oLine.StartPoint.X, oLine.StartPoint.Y), 0, 0, 0)
                        oPline.AddVertexAt(1, New Point2d(oLine.EndPoint.X, oLine.EndPoint.Y), 0, 0, 0)
                        oPline.Layer = oLine.Layer
                    Else
                        oLine.UpgradeOpen()
                        oLine.Erase()
                    End If
                ElseIf Not (sLayer = LazyStringTable.GetString127() And Not oLine.ColorIndex = 6) Then
                    oPline = New Polyline(2)
                    oPline.AddVertexAt(0, New Point2d(oLine.StartPoint.X, oLine.StartPoint.Y), 0, 0, 0)
                    oPline.AddVertexAt(1, New Point2d(oLine.EndPoint.X, oLine.EndPoint.Y), 0, 0, 0)
                    oPline.Layer = oLine.Layer
                End If
            End If

            If Not oPline Is Nothing Then
                Select Case sLayer
                    Case LazyStringTable.GetString126()
                        ' If several polylines sit on the boundary layer, the last one in
                        ' selection order wins.
                        oBounds = oPline
                    Case LazyStringTable.GetString24(), LazyStringTable.GetString23()
                        oLevels.Add(oPline)
                    Case LazyStringTable.GetString127(), LazyStringTable.GetString128()
                        oLevels.Add(oPline)
                End Select
            Else
                Dim oBlockRef As BlockReference = TryCast(oEnt, BlockReference)
                If Not oBlockRef Is Nothing Then
                    Dim oAcadBlref As AcadBlockReference = New AcadBlockReference(oBlockRef, oAcadDrawing)
                    ' Blocks are matched by effective name, upper-cased, so dynamic block
                    ' references count as their base block; unmatched names are ignored.
                    Select Case oAcadBlref.EffectiveName.ToUpper
                        Case LazyStringTable.GetString129() : oPiers.Add(oAcadBlref)
                        Case LazyStringTable.GetString130() : oRebars.Add(oAcadBlref)
                        Case LazyStringTable.GetString131() : oSections.Add(oAcadBlref)
                        Case LazyStringTable.GetString132() : oTies.Add(oAcadBlref)
                        Case LazyStringTable.GetString133() : oBreaks.Add(oAcadBlref)
                        Case LazyStringTable.GetString134() : oAnchors.Add(oAcadBlref)
                    End Select
                Else
                    ' Only non-polyline, non-block entities reach this point, including lines that
                    ' were not converted; they are erased when their layer name contains the given
                    ' text and EraseUnknowns is set.
                    If EraseUnknowns AndAlso oEnt.Layer.ToUpper.Contains(LazyStringTable.GetString135()) Then
                        oEnt.UpgradeOpen()
                        oEnt.Erase()
                    End If
                End If
            End If
        Next

        'Report to CAD
        ThisEditor.WriteMessage(LazyStringTable.GetString136())
        ' The boundary is reported only when found; the counts below are always written, zero
        ' included.
        If Not oBounds Is Nothing Then ThisEditor.WriteMessage(LazyStringTable.GetString137())
        ThisEditor.WriteMessage(LazyStringTable.GetString121() & oPiers.Count.ToString & LazyStringTable.GetString138())
        ThisEditor.WriteMessage(LazyStringTable.GetString121() & oTies.Count.ToString & LazyStringTable.GetString139())
        ThisEditor.WriteMessage(LazyStringTable.GetString121() & oRebars.Count.ToString & LazyStringTable.GetString140())
        ThisEditor.WriteMessage(LazyStringTable.GetString121() & oSections.Count.ToString & LazyStringTable.GetString141())
        ThisEditor.WriteMessage(LazyStringTable.GetString121() & oBreaks.Count.ToString & LazyStringTable.GetString142())
        ThisEditor.WriteMessage(LazyStringTable.GetString121() & oAnchors.Count.ToString & LazyStringTable.GetString143())
    End Sub



    ''' <summary>
    ''' Drafts the selected beam, then erases the helper entities that drafting consumed; it raises
    ''' an error when no boundary was found.
    ''' </summary>
    Private Shared Sub ProcessDraft(ByVal oSS As SelectionSet, _
                                        ByVal ptInsert As Point3d, _
                                        ByVal ptCorner As Point3d, _
                                        ByVal oAcadDrawing As AcadDrawing)

        'Objects to be return to process
        Dim oBoundary As Polyline = Nothing
        Dim oPiers As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oTies As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oRebars As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oSections As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oBreaks As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oAnchors As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oLevels As List(Of Polyline) = New List(Of Polyline)


        'Get info
        GetInfo(oSS, oAcadDrawing, oBoundary, oPiers, oTies, oRebars, oSections, oBreaks, oAnchors, oLevels, True)

        'Set selection for debug
        ThisEditor.SetImpliedSelection(oSS.GetObjectIds)

        If oBoundary Is Nothing Then
            ThisEditor.WriteMessage(LazyStringTable.GetString144())
            ' The raised error goes up to Process_Beam's Catch, which aborts the nested
            ' transaction and reports the message.
            Err.Raise(2411, , LazyStringTable.GetString145())
            Exit Sub
        End If

        Dim oDetailing As BeamDetailing = New BeamDetailing(oBoundary, oPiers, oTies, oRebars, oSections, oBreaks, oAnchors, oLevels, oAcadDrawing)
        ' Level polylines, breaks and anchors are passed to BeamDetailing, so they are erased only
        ' after drafting.
        oDetailing.DraftAll(oAcadDrawing)
        ' Only level polylines on layer 127 are erased; erase errors are swallowed so the
        ' remaining entities are still handled.
        For Each oPline As Polyline In oLevels
            If oPline.Layer.ToUpper = LazyStringTable.GetString127() Then
                Try
                    oPline.UpgradeOpen()
                    oPline.Erase()
                Catch ex As System.Exception
                End Try
            End If
        Next

        ' Anchor and break blocks are erased in all cases after drafting.
        For Each oRef As AcadBlockReference In oAnchors
            oRef.BlockReference.UpgradeOpen()
            oRef.BlockReference.Erase()
        Next
        For Each oRef As AcadBlockReference In oBreaks
            oRef.BlockReference.UpgradeOpen()
            oRef.BlockReference.Erase()
        Next
    End Sub


    ''' <summary>
    ''' Runs the same collection as ProcessDraft but erases nothing in GetInfo, then clones and
    ''' draws the beam shifted sideways.
    ''' </summary>
    Private Shared Sub ProcessDetail(ByVal oSS As SelectionSet, _
                                              ByVal ptInsert As Point3d, _
                                              ByVal ptCorner As Point3d, _
                                              ByVal oAcadDrawing As AcadDrawing)

        'Objects to be return to process
        Dim oBoundary As Polyline = Nothing
        Dim oPiers As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oTies As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oRebars As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oSections As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oBreaks As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oAnchors As List(Of AcadBlockReference) = New List(Of AcadBlockReference)
        Dim oLevels As List(Of Polyline) = New List(Of Polyline)

        'Get info
        GetInfo(oSS, oAcadDrawing, oBoundary, oPiers, oTies, oRebars, oSections, oBreaks, oAnchors, oLevels, False)

        ' Same missing-boundary rule as ProcessDraft: the raised error makes Process_Beam abort
        ' this beam.
        If oBoundary Is Nothing Then
            ThisEditor.WriteMessage(LazyStringTable.GetString144())
            Err.Raise(2411, , LazyStringTable.GetString145())
            Exit Sub
        End If

        Dim oDetailing As BeamDetailing = New BeamDetailing(oBoundary, oPiers, oTies, oRebars, oSections, oBreaks, oAnchors, oLevels, oAcadDrawing)
        ' The shift is the window's width only; with the callout at X 100 and the corner at X 120,
        ' the vector is (20,0,0).
        oDetailing.CloneAndDraw(New Vector3d(ptCorner.X - ptInsert.X, 0, 0), oAcadDrawing)

    End Sub

End Class

End Namespace
