Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports CyriRa
Imports Localization
Imports Toolbox
Imports Xunit

''' <summary>
''' The rebar settings dialog and the bending settings dialog. The settings dialog is driven
''' through its own handlers: opened from its command it stops in its Load, where the empty symbol
''' box is compared with a hidden text.
''' </summary>
Public Class SettingsDialogTests
    Public Sub New()
        OpenDrawing()
    End Sub

    <Fact>
    Public Sub OkSavesTheSettingsAndClearsTheCachedTables()
        Dim form As New frmSettings
        form.RebarSymbolIBox.Text = "@"
        form.ImperialRadio.Checked = True
        form.RebarSymbolMBox.Text = "M"
        form.TableTitleBox.Text = "SCHEDULE"
        form.MaxLengthBox.Text = "40'"
        md_Commands.ImperialWeightTable = New RTable("DIA, W" & vbLf & "5, 1", False)
        RebarItem.ImperialHookTable = md_Commands.ImperialWeightTable
        CallPrivate(form, "cmdOK_Click", form.OkButton, EventArgs.Empty)
        Assert.Equal(DialogResult.OK, form.DialogResult)
        Assert.Equal({"@", "M", "SCHEDULE"}, {Commons.Settings_RebarSymbolI, Commons.Settings_RebarSymbolM, Commons.Settings_RebarTableTitle})
        Assert.True(Commons.Settings_Imperial)
        Assert.Equal(480.0, Commons.MaxLength)
        Assert.Null(md_Commands.ImperialWeightTable)
        Assert.Null(RebarItem.ImperialHookTable)
    End Sub

    <Fact>
    Public Sub SwitchingToImperialConvertsTheMaxLength()
        Commons.Settings_Imperial = False
        Dim form As New frmSettings
        form.RebarSymbolIBox.Text = "#"
        form.MaxLengthBox.Text = "12192"
        form.ImperialRadio.Checked = True
        Assert.Equal("40'", form.MaxLengthBox.Text)
        Assert.EndsWith(Commons.RebarCalloutExample(True, "#"), form.ExampleLabel.Text)
    End Sub

    <Fact>
    Public Sub SymbolsAndMaxLengthAreChecked()
        JTBW_AutoCAD.Commons1.MessageBoxSuppress()
        Dim form As New frmSettings
        form.RebarSymbolIBox.Text = " 5x"
        CallPrivate(form, "cmdOption_Validated", form.RebarSymbolIBox, EventArgs.Empty)
        Assert.Equal("#", form.RebarSymbolIBox.Text)
        form.RebarSymbolMBox.Text = "%ab"
        CallPrivate(form, "cmdOption_Validated", form.RebarSymbolMBox, EventArgs.Empty)
        Assert.Equal("%", form.RebarSymbolMBox.Text)
        form.MaxLengthBox.Text = "abc"
        CallPrivate(form, "txMaxLength_Validated", form.MaxLengthBox, EventArgs.Empty)
        Assert.Equal("720", form.MaxLengthBox.Text)
        form.MaxLengthBox.Text = "30'"
        CallPrivate(form, "txMaxLength_Validated", form.MaxLengthBox, EventArgs.Empty)
        Assert.Equal("360", form.MaxLengthBox.Text)
        Assert.Equal({StringTable.GetString340(), StringTable.GetString344()}, JTBW_AutoCAD.Commons1.HeldMessages)
    End Sub

    <Fact>
    Public Sub EditedWeightTableIsSavedToItsFile()
        Dim file As String = Path.GetTempFileName()
        Try
            IO.File.WriteAllText(file, "DIA,WEIGHT" & vbLf & "5,1.043" & vbLf)
            md_Commands.ImperialWeightTable = New RTable(file, True)
            Application.DialogAnswers.Enqueue("click OkButton")
            CallPrivate(New frmSettings, "cmdEditWeightTable_Click", Nothing, EventArgs.Empty)
            Assert.Equal({"DIA, WEIGHT", "5, 1.043"}, IO.File.ReadAllLines(file))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub UpdateBlocksReloadsDefinitionsFromTheSupportFolder()
        Dim db As Database = OpenDrawing("BLOCK|TESTBLOCK", "LINE|0|0|256|0,0|1,0", "ENDBLOCK", "INSERT|30|0|256|TESTBLOCK|0,0|1|0")
        Dim blockFile As String = Path.Combine(SupportFolder, "TESTBLOCK")
        Try
            IO.File.WriteAllLines(blockFile, {"LINE|1|0|256|0,0|2,0", "LINE|2|0|256|0,0|0,2"})
            Dim output As String = Capture(Sub() CallPrivate(New frmSettings, "cmdUpdateBlocks_Click", Nothing, EventArgs.Empty))
            Assert.Contains("1 block definition(s) updated.", output)
            Assert.Contains("LINE|0|0|256|0,0|0,2", AcadStub.HostDrawing.ToText(db))
        Finally
            IO.File.Delete(blockFile)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the bending dialog's command on every callout of the drawing, pressing OK. The dialog
    ''' lists the shape pictures of the support folder, so that folder must exist.
    ''' </summary>
    Private Shared Sub RunBendingCommand(ParamArray moreAnswers As String())
        RebarItem.BendingTable = New RTable("TYPE, S16" & vbLf & "S33, x", False)
        Dim shapes As String = Path.Combine(SupportFolder, StringTable.GetString141())
        Dim existed As Boolean = Directory.Exists(shapes)
        Directory.CreateDirectory(shapes)
        Try
            Editor.Answers.Enqueue("all")
            Application.DialogAnswers.Enqueue("click OkButton")
            For Each answer As String In moreAnswers
                Application.DialogAnswers.Enqueue(answer)
            Next
            md_Commands.cmdBENDING_SETTINGS()
        Finally
            If Not existed Then Directory.Delete(shapes)
        End Try
    End Sub

    ''' <summary>
    ''' The bending dialog's command: the picked callout is loaded, and OK writes it back.
    ''' </summary>
    <Fact>
    Public Sub BendingCommandLoadsPickedCalloutsAndOkWritesThemBack()
        Dim db As Database = OpenDrawing(CalloutDrawing)
        RunBendingCommand()
        Assert.Equal("3#5", Dialogs.BendingSettingsForm.Callout1Text)
        Assert.Equal(2.0, Dialogs.BendingSettingsForm.LastScale)
        Assert.Equal(StringTable.GetString15(), Attributes(db, "20")("S155"))
    End Sub

    ''' <summary>
    ''' Two callouts whose first callout differs, each with one callout attribute: OK leaves that
    ''' attribute alone and still writes both callouts back.
    ''' </summary>
    <Fact>
    Public Sub OkWithVaryingCallout1AndOneCalloutAttributeWritesBack()
        Dim lines As New List(Of String)(CalloutDrawing)
        lines.Insert(6, "ATTDEF|S273||0,-20|2.5")
        lines.AddRange({"ATTRIB|26|S273|A", "INSERT|30|0|256|CALLOUT|100,0|2|0", "ATTRIB|31|S154|1", "ATTRIB|32|S155|old",
                        "ATTRIB|33|S156|list", "ATTRIB|34|S158|4#5", "ATTRIB|35|S158|", "ATTRIB|36|S273|B"})
        Dim db As Database = OpenDrawing(lines.ToArray)
        ' Should OK fail, this closes the dialog that it leaves open.
        RunBendingCommand("close")
        Assert.Equal({StringTable.GetString15(), "A"}, {Attributes(db, "20")("S155"), Attributes(db, "20")("S273")})
        Assert.Equal({StringTable.GetString15(), "B"}, {Attributes(db, "30")("S155"), Attributes(db, "30")("S273")})
    End Sub
End Class
