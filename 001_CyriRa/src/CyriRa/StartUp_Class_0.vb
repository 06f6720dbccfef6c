' Ties the add-in to AutoCAD's load and unload cycle: the resolver is registered before the add-in
' starts, and the add-in is shut down on unload.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Namespace CyriRa
Public Class StartUp_Class_0
    Implements IExtensionApplication
    Public Sub Initialize() Implements IExtensionApplication.Initialize
        ' Nothing falls back to the current domain and executing assembly; this runs first so that
        ' failed bindings during startup can be resolved.
        Dialogs.AssemblyResolver.RegisterResolver(Nothing, Nothing)
        Dialogs.AddinStartup.InitializeAddin()
    End Sub
    Public Sub Terminate() Implements IExtensionApplication.Terminate
        Dialogs.AddinStartup.TerminateAddin()
    End Sub
End Class
End Namespace
