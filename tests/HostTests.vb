Imports System.IO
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
            Dim start As New ProcessStartInfo("mono", String.Join(" ", {Path.Combine(BinFolder, "AcadHost.exe"), "drawing.txt", "script.txt", "out.txt"})) With {
                .WorkingDirectory = folder, .UseShellExecute = False, .RedirectStandardOutput = True}
            Dim output As String
            Using host As Process = Process.Start(start)
                output = host.StandardOutput.ReadToEnd()
                host.WaitForExit()
                Assert.Equal(0, host.ExitCode)
            End Using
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
End Class
