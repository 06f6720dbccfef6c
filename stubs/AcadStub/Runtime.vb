' Stands in for the CAD host's API (Autodesk.AutoCAD.Runtime): plain code written for this project.
Namespace Autodesk.AutoCAD.Runtime
Public Interface IExtensionApplication
  Sub Initialize()
  Sub Terminate()
End Interface

<Flags>
Public Enum CommandFlags
  Modal = 0
  Transparent = 1
  UsePickSet = 2
  Redraw = 4
  Session = &H200000
End Enum

Public Enum DxfCode
  Start = 0
  BlockName = 2
  LayerName = 8
End Enum

<AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
Public NotInheritable Class CommandMethodAttribute
  Inherits Attribute
  Public ReadOnly Property GroupName As String
  Public ReadOnly Property GlobalName As String
  Public ReadOnly Property Flags As CommandFlags
  Public Sub New(globalName As String)
    Me.New(Nothing, globalName, CommandFlags.Modal)
  End Sub
  Public Sub New(group As String, globalName As String, flags As CommandFlags)
    GroupName = group : Me.GlobalName = globalName : Me.Flags = flags
  End Sub
End Class

''' <summary>An error of the host; the message is the host's status name (eWasErased, eNotOpenForWrite, ...).</summary>
Public Class Exception
  Inherits System.Exception
  Public Sub New(message As String)
    MyBase.New(message)
  End Sub
End Class
End Namespace
