Imports System.IO
Imports Localization
Imports Xunit

''' <summary>
''' The start: the console host loads both plug-ins, runs a script's command and writes the drawing.
''' </summary>
Public Class HostTests
    <Fact>
    Public Sub HostLoadsPluginsRunsScriptAndWritesDrawingBack()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "hosttest" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Try
            File.WriteAllText(Path.Combine(folder, "drawing.txt"), "LINE|1A|0|256|0,0|100,0" & vbLf)
            File.WriteAllText(Path.Combine(folder, "script.txt"), "JTBW_DETAILBEAM" & vbLf & "NO_SUCH_COMMAND" & vbLf)
            Dim output As String = RunHost(folder)
            Assert.Contains("CyriRa loaded", output)
            ' The command runs up to its version check, whose message box the host prints.
            Assert.Contains("Command: JTBW_DETAILBEAM", output)
            Assert.Contains("[message] " & App.Resources.LazyStringTable.GetString104(), output)
            Assert.Contains("Unknown command: NO_SUCH_COMMAND", output)
            Assert.Contains("LINE|1A|0|256|0,0|100,0", File.ReadAllText(Path.Combine(folder, "out.txt")))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each start reads the settings that the start before it saved when it unloaded: the second
    ''' start parses the callout and writes it back as the first did.
    ''' </summary>
    <Fact>
    Public Sub SettingsSavedAtUnloadAreReadByTheNextStart()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "hosttest" & Guid.NewGuid.ToString("N"))
        Dim shapes As String = Path.Combine(SupportFolder, StringTable.GetString141())
        Dim bendingTable As String = Path.Combine(shapes, StringTable.GetString142())
        Dim existed As Boolean = Directory.Exists(shapes)
        Directory.CreateDirectory(folder)
        Directory.CreateDirectory(shapes)
        Try
            File.WriteAllText(bendingTable, "TYPE, S16" & vbLf & "S33, x" & vbLf)
            File.WriteAllLines(Path.Combine(folder, "drawing.txt"), CalloutDrawing)
            File.WriteAllLines(Path.Combine(folder, "script.txt"), {"JTBW_BENDINGSETTINGS", "select 20", "click OkButton"})
            Dim first As String = RunHost(folder)
            Dim written As String = File.ReadAllText(Path.Combine(folder, "out.txt"))
            Assert.Contains("ATTRIB|22|S155|" & StringTable.GetString15(), written)
            Assert.Equal(first, RunHost(folder))
            Assert.Equal(written, File.ReadAllText(Path.Combine(folder, "out.txt")))
        Finally
            Directory.Delete(folder, True)
            If existed Then File.Delete(bendingTable) Else Directory.Delete(shapes, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the host on the folder's drawing.txt and script.txt, writing out.txt there and keeping
    ''' its saved settings there too; returns what it printed.
    ''' </summary>
    Private Function RunHost(folder As String) As String
        Dim start As New ProcessStartInfo("mono", String.Join(" ", {Path.Combine(BinFolder, "AcadHost.exe"), "drawing.txt", "script.txt", "out.txt"})) With {
            .WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True}
        start.EnvironmentVariables("XDG_DATA_HOME") = folder
        Using host As Process = Process.Start(start)
            Dim output As String = host.StandardOutput.ReadToEnd()
            host.WaitForExit()
            Assert.Equal(0, host.ExitCode)
            Return output
        End Using
    End Function
End Class
