Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports JTBW_AutoCAD
Imports JTBW_AutoCAD.Commons1
Imports Toolbox
Imports ThisApplication = Autodesk.AutoCAD.ApplicationServices.Application

Namespace CyriRa
''' <summary>
''' The weight tables, the table loader and the commands that open the two settings dialogs.
''' </summary>
Public Class md_Commands
    ''' <summary>
    ''' Weight per length by diameter, of imperial and of metric bars.
    ''' </summary>
    Public Shared ImperialWeightTable As RTable
    Public Shared MetricWeightTable As RTable
    ''' <summary>
    ''' When True, bars only match when their old marks are equal too.
    ''' </summary>
    Public Shared MatchOldMarks As Boolean

    ''' <summary>
    ''' Loads both weight tables from the support folder.
    ''' </summary>
    Public Shared Sub LoadWeightTables()
        LoadTable(StringTable.GetString141(), "WeightImperial.txt", ImperialWeightTable, "Weight")
        LoadTable(StringTable.GetString141(), "WeightMetric.txt", MetricWeightTable, "Weight")
    End Sub

    ''' <summary>
    ''' Loads the table file from the folder of that name beside the add-in folder, once: a table
    ''' already loaded is kept. A missing file is reported and leaves the table Nothing. key becomes
    ''' the table's title.
    ''' </summary>
    Public Shared Sub LoadTable(ByVal folder As String, ByVal file As String, ByRef table As RTable, ByVal key As String)
        If table IsNot Nothing Then Return
        Dim path As String = IO.Path.Combine(IO.Path.GetDirectoryName(My.Application.Info.DirectoryPath), folder, file)
        If Not IO.File.Exists(path) Then
            ThisEditor().WriteMessage(vbLf & "Table file not found: " & path)
            Return
        End If
        table = New RTable(path, True)
        table.Title = key
    End Sub

    ''' <summary>
    ''' Orders bending shape names by their leading number, then by name.
    ''' </summary>
    Public Shared Function CompareShapeNames(ByVal first As String, ByVal second As String) As Integer
        Dim byNumber As Integer = Val(first).CompareTo(Val(second))
        If byNumber <> 0 Then Return byNumber
        Return String.Compare(first, second, StringComparison.OrdinalIgnoreCase)
    End Function

    <CommandMethod("JTBWPLUGINS", "JTBW_REBARSETTINGS", CommandFlags.Modal)>
    Public Shared Sub cmdREBAR_SETTINGS()
        ThisApplication.ShowModalDialog(New frmSettings)
    End Sub

    ''' <summary>
    ''' Asks for the rebar callout blocks, loads them into the bending dialog and keeps its changes
    ''' when it closes with OK.
    ''' </summary>
    <CommandMethod("JTBWPLUGINS", "JTBW_BENDINGSETTINGS", CommandFlags.Modal)>
    Public Shared Sub cmdBENDING_SETTINGS()
        Dim opts As New PromptSelectionOptions()
        opts.MessageForAdding = vbLf & "Select rebar callouts: "
        Dim result As PromptSelectionResult = ThisEditor().GetSelection(opts, New SelectionFilter({New TypedValue(CInt(DxfCode.Start), "INSERT")}))
        If result.Status <> PromptStatus.OK Then Return
        Using tr As Transaction = NewTrans(Nothing)
            Dim drawing As New AcadDrawing(ThisDatabase(), tr)
            Dim blocks As New List(Of AcadBlockReference)
            For Each id As ObjectId In result.Value.GetObjectIds
                blocks.Add(New AcadBlockReference(tr.GetObject(id, OpenMode.ForRead), drawing))
            Next
            Using form As New Dialogs.BendingSettingsForm
                form.ApplyBlocks(blocks, drawing)
                If ThisApplication.ShowModalDialog(form) = DialogResult.OK Then tr.Commit()
            End Using
        End Using
    End Sub
End Class
End Namespace
