Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports App.Resources
Imports Xunit

''' <summary>
''' The beam detailing command, its dialog, and the draft and detail runs behind the licence. Block,
''' layer, attribute and property names are the hidden names as LazyStringTable gives them.
''' </summary>
Public Class DetailBeamTests
    ''' <summary>
    ''' A beam callout whose window (2000 wide, so 1000 from its point, and 1000 deep) holds the
    ''' beam outline, on the boundary layer when withBoundary.
    ''' </summary>
    Private Shared Function BeamDrawing(withBoundary As Boolean) As Database
        Return OpenDrawing(
            "BLOCK|" & LazyStringTable.GetString106(), "DYNPROP|" & LazyStringTable.GetString53() & "|2000", "DYNPROP|" & LazyStringTable.GetString112() & "|1000",
            "ATTDEF|" & LazyStringTable.GetString113() & "||0,0|2.5", "ATTDEF|" & LazyStringTable.GetString115() & "||0,-4|2.5",
            "ATTDEF|" & LazyStringTable.GetString116() & "|1|0,-8|2.5", "ATTDEF|" & LazyStringTable.GetString117() & "|B1|0,-12|2.5", "ENDBLOCK",
            "INSERT|40|0|256|" & LazyStringTable.GetString106() & "|0,1000|1|0",
            "ATTRIB|41|" & LazyStringTable.GetString113() & "|", "ATTRIB|42|" & LazyStringTable.GetString115() & "|",
            "ATTRIB|43|" & LazyStringTable.GetString116() & "|1", "ATTRIB|44|" & LazyStringTable.GetString117() & "|B1",
            "PLINE|50|" & If(withBoundary, LazyStringTable.GetString126(), "0") & "|256|100,400;900,400;900,600;100,600|closed")
    End Function

    <Fact>
    Public Sub DetailBeamStopsAtTheVersionCheckAndBehindItTheLicenceRefuses()
        OpenDrawing()
        Application.DialogAnswers.Enqueue("click DraftButton")
        Dim output As String = Capture(AddressOf RalleVia.md_Commands.cmdDETAIL_BEAM)
        Assert.Contains("[message] " & LazyStringTable.GetString104(), output)
        Core.Application.Variables(LazyStringTable.GetString103()) = "24.3s"
        Try
            output = Capture(AddressOf RalleVia.md_Commands.cmdDETAIL_BEAM)
            Assert.DoesNotContain("[message]", output)
            ' The dialog never opened, so its answer is still waiting.
            Assert.Single(Application.DialogAnswers)
        Finally
            Core.Application.Variables.Remove(LazyStringTable.GetString103())
        End Try
    End Sub

    <Fact>
    Public Sub VersionCheckReadsTheFirstFourCharacters()
        Assert.False(RalleVia.md_Commands.ValidCadVersion(25.1))
        Core.Application.Variables(LazyStringTable.GetString103()) = "25.1x"
        Try
            Assert.True(RalleVia.md_Commands.ValidCadVersion(25.1))
            Core.Application.Variables(LazyStringTable.GetString103()) = "25.2"
            Assert.False(RalleVia.md_Commands.ValidCadVersion(25.1))
        Finally
            Core.Application.Variables.Remove(LazyStringTable.GetString103())
        End Try
    End Sub

    Private Shared Function ShowTieDialog(ParamArray answers As String()) As Callbacks.TieInsertDialog
        For Each answer As String In answers
            Application.DialogAnswers.Enqueue(answer)
        Next
        Dim dialog As New Callbacks.TieInsertDialog
        dialog.DialogResult = Application.ShowModalDialog(dialog)
        Return dialog
    End Function

    <Fact>
    Public Sub TieDialogButtonsGiveTheirChoices()
        OpenDrawing()
        Assert.Equal(DialogResult.Yes, ShowTieDialog("tab BlockTab", "click DraftButton").DialogResult)
        Assert.Equal(DialogResult.No, ShowTieDialog("tab BlockTab", "click DetailButton").DialogResult)
        Assert.Equal(DialogResult.Cancel, ShowTieDialog("click CancelButton").DialogResult)
        Dim output As String = Capture(Sub() Assert.Equal(DialogResult.Cancel, ShowTieDialog("tab TieTab", "click UpdateBlocksButton").DialogResult))
        Assert.Contains("block definition(s) updated.", output)
    End Sub

    <Fact>
    Public Sub TieDialogRemembersItsTabAndTheBottomCalloutSetting()
        OpenDrawing()
        ShowTieDialog("tab TieTab", "check AllTieCalloutBottomCheck", "close")
        Try
            Dim dialog As Callbacks.TieInsertDialog = ShowTieDialog("close")
            Assert.Same(dialog.TieTab, dialog.MainTabs.SelectedTab)
            Assert.True(dialog.AllTieCalloutBottomCheck.Checked)
        Finally
            ShowTieDialog("tab BlockTab", "check AllTieCalloutBottomCheck", "close")
        End Try
    End Sub

    <Fact>
    Public Sub TieDialogInsertsTheTemplateExplodedAtThePickedPoint()
        Dim db As Database = OpenDrawing()
        Dim template As String = Path.Combine(SupportFolder, LazyStringTable.GetString99())
        Try
            File.WriteAllLines(template, {"LINE|1|0|256|0,0|5,0"})
            Editor.Answers.Enqueue("point 10,20")
            Assert.Equal(DialogResult.Cancel, ShowTieDialog("tab TieTab", "click InsertButton").DialogResult)
            Dim text As String = AcadStub.HostDrawing.ToText(db)
            Assert.Contains("|10,20|15,20", text)
            Assert.DoesNotContain("INSERT|", text)
        Finally
            File.Delete(template)
        End Try
    End Sub

    <Fact>
    Public Sub DraftRunWritesItsErrorToTheBeamCallout()
        Dim db As Database = BeamDrawing(True)
        Editor.Answers.Enqueue("all")
        Dim output As String = Capture(Sub() RalleVia.md_Commands.ProcessBeams(True))
        Dim note As String = Attributes(db, "40")(LazyStringTable.GetString113())
        ' The beam is read; building its detail then stops at a member that a hidden name gives.
        Assert.StartsWith(LazyStringTable.GetString125(), note)
        Assert.Contains(LazyStringTable.GetString159(), note)
        Assert.Contains("[message] " & LazyStringTable.GetString124(), output)
    End Sub

    <Fact>
    Public Sub DraftRunWithoutBoundaryReportsIt()
        Dim db As Database = BeamDrawing(False)
        Editor.Answers.Enqueue("all")
        Capture(Sub() RalleVia.md_Commands.ProcessBeams(True))
        Assert.Contains(LazyStringTable.GetString145(), Attributes(db, "40")(LazyStringTable.GetString113()))
    End Sub

    <Fact>
    Public Sub DetailRunWritesItsErrorToTheOtherAttribute()
        Dim db As Database = BeamDrawing(True)
        Editor.Answers.Enqueue("all")
        Capture(Sub() RalleVia.md_Commands.ProcessBeams(False))
        Dim texts As Dictionary(Of String, String) = Attributes(db, "40")
        Assert.Contains(LazyStringTable.GetString159(), texts(LazyStringTable.GetString115()))
        Assert.Equal(LazyStringTable.GetString114(), texts(LazyStringTable.GetString113()))
    End Sub
End Class
