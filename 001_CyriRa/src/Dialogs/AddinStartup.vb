Imports ThisApplication = Autodesk.AutoCAD.ApplicationServices.Application

Namespace Dialogs
''' <summary>
''' What the add-in does when the host loads and unloads it.
''' </summary>
Friend Module AddinStartup
    Friend Sub InitializeAddin()
        ThisApplication.DocumentManager.MdiActiveDocument.Editor.WriteMessage(vbLf & "CyriRa loaded: JTBW_REBARSETTINGS, JTBW_BENDINGSETTINGS.")
    End Sub

    Friend Sub TerminateAddin()
        CyriRa.Commons.Settings_Save()
    End Sub
End Module
End Namespace
