' Stands in for the CAD host's API (Autodesk.AutoCAD.ApplicationServices): the active document, dialogs
' and system variables; plain code written for this project.
Imports Autodesk.AutoCAD.DatabaseServices
Namespace Autodesk.AutoCAD.ApplicationServices
Public NotInheritable Class Application
  Public Shared ReadOnly Property DocumentManager As New DocumentCollection
  Public Shared ReadOnly DialogAnswers As New Queue(Of String)
  Public Shared ReadOnly Property AcadApplication As Object = New AcadApplicationObject
  ''' <summary>Shows the form for real: queued DialogAnswers drive it, else it waits for a user.</summary>
  Public Shared Function ShowModalDialog(formToShow As Form) As DialogResult
    AcadStub.HostDialogs.AutoCloseMessageBoxes()
    Return formToShow.ShowDialog()
  End Function
  Public Shared Function ShowModalDialog(owner As IWin32Window, formToShow As Form) As DialogResult
    AcadStub.HostDialogs.AutoCloseMessageBoxes()
    Return formToShow.ShowDialog(owner)
  End Function
  Public Shared Sub ShowModelessDialog(formToShow As Form)
    formToShow.Show()
  End Sub
End Class

Public Class DocumentCollection
  Public Property MdiActiveDocument As Document
End Class

Public Class Document
  Public ReadOnly Property Database As Database
  Public ReadOnly Property Editor As EditorInput.Editor
  Public Sub New(database As Database)
    Me.Database = database : Editor = New EditorInput.Editor(database)
  End Sub
  Public ReadOnly Property Name As String
    Get
      Return If(Database.Filename = "", "Drawing1.dwg", Database.Filename)
    End Get
  End Property
End Class

''' <summary>Keeps the view window: ZoomWindow sets it, ZoomPrevious brings back the one before.</summary>
Public Class AcadApplicationObject
  Private ReadOnly Views As New Stack(Of Object())
  Public Property View As Object()
  Public Sub ZoomWindow(lowerLeft As Object, upperRight As Object)
    Views.Push(View) : View = {lowerLeft, upperRight}
  End Sub
  Public Sub ZoomPrevious()
    If Views.Count > 0 Then View = Views.Pop()
  End Sub
End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices.Core
Public NotInheritable Class Application
  ''' <summary>The host's system variables by name (none unless a host or test puts them here).</summary>
  Public Shared ReadOnly Variables As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
  Public Shared Function GetSystemVariable(name As String) As Object
    Dim v As Object = Nothing
    Variables.TryGetValue(name, v)
    Return v
  End Function
  Public Shared Sub SetSystemVariable(name As String, value As Object)
    If Not Variables.ContainsKey(name) Then Throw New Runtime.Exception("eInvalidInput: no system variable " & name)
    Variables(name) = value
  End Sub
End Class
End Namespace
