' Stands in for the CAD host's API (Autodesk.AutoCAD.EditorInput): prompts answered from a queue that the
' console host (or a test) fills; plain code written for this project.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Namespace Autodesk.AutoCAD.EditorInput
Public Enum PromptStatus
  None = 5000
  OK = 5100
  [Error] = -5001
  Cancel = -5002
End Enum

''' <summary>ANDs its values: code 0 the type (INSERT, LINE, LWPOLYLINE, TEXT...), 2 the block name, 8 the layer;
''' each a comma-separated list of patterns (* any run, ? one character), any case.</summary>
Public Class SelectionFilter
  Private ReadOnly V As TypedValue()
  Public Sub New(value As TypedValue())
    V = If(value, {})
  End Sub
  Friend Function Match(e As Entity) As Boolean
    Return V.All(Function(t)
            Dim s = If(t.TypeCode = 0, e.Dxf(), If(t.TypeCode = 2, TryCast(e, BlockReference)?.Name, If(t.TypeCode = 8, e.Layer, Nothing)))
            If t.TypeCode <> 0 AndAlso t.TypeCode <> 2 AndAlso t.TypeCode <> 8 Then Throw New Runtime.Exception("eInvalidInput: this host filters on codes 0, 2 and 8, not " & t.TypeCode)
            Return s IsNot Nothing AndAlso Regex.IsMatch(s, "^(?:" & Regex.Escape(CStr(t.Value)).Replace("\*", ".*").Replace("\?", ".").Replace(",", "|") & ")$", RegexOptions.IgnoreCase)
          End Function)
  End Function
End Class

Public Class PromptSelectionOptions
  Public Property MessageForAdding As String = "Select objects:"
  Public Property RejectObjectsOnLockedLayers As Boolean
  Public Property SingleOnly As Boolean
End Class

Public Class PromptPointOptions
  Public Property Message As String
  Public Property AllowNone As Boolean
  Public Sub New(message As String)
    Me.Message = message
  End Sub
End Class

Public Class SelectedObject
  Public ReadOnly Property ObjectId As ObjectId
  Friend Sub New(id As ObjectId)
    ObjectId = id
  End Sub
End Class

Public Class SelectionSet
  Inherits List(Of SelectedObject)
  Public Function GetObjectIds() As ObjectId()
    Return Me.Select(Function(s) s.ObjectId).ToArray()
  End Function
End Class

Public Class PromptSelectionResult
  Public ReadOnly Property Status As PromptStatus
  Public ReadOnly Property Value As SelectionSet
  Friend Sub New(status As PromptStatus, value As SelectionSet)
    Me.Status = status : Me.Value = value
  End Sub
End Class

Public Class PromptPointResult
  Public ReadOnly Property Status As PromptStatus
  Public ReadOnly Property Value As Point3d
  Friend Sub New(status As PromptStatus, value As Point3d)
    Me.Status = status : Me.Value = value
  End Sub
End Class

''' <summary>The command line. A prompt prints its message and takes the next of Answers: for a selection "all" or
''' hex handles (space or comma separated), for a point "x,y" or "x,y,z" (UCS); "cancel" (or no answer left)
''' cancels. A leading "select " or "point " is dropped.</summary>
Public Class Editor
  Public Shared ReadOnly Answers As New Queue(Of String)
  Private ReadOnly Db As Database
  Public Property CurrentUserCoordinateSystem As Matrix3d = Matrix3d.Identity
  Friend Sub New(db As Database)
    Me.Db = db
  End Sub
  Public Sub WriteMessage(message As String, ParamArray parameter() As Object)
    If parameter?.Length > 0 Then message = String.Format(message, parameter)
    Console.WriteLine(If(message, "").Trim(ChrW(13), ChrW(10)))
  End Sub
  Private Shared Function Take(prompt As String, keyword As String) As String
    Dim a = If(Answers.Count > 0, Answers.Dequeue().Trim(), "cancel")
    If a.StartsWith(keyword & " ", StringComparison.OrdinalIgnoreCase) Then a = a.Substring(keyword.Length).Trim()
    Console.WriteLine(If(prompt, "").Trim() & " " & a)
    Return a.ToLowerInvariant()
  End Function
  Private Function Space() As IEnumerable(Of Entity)
    Return Db.MS.Ents.Where(Function(e) Not e.Erased)
  End Function
  Private Shared Function Result(es As IEnumerable(Of Entity)) As PromptSelectionResult
    Dim s As New SelectionSet
    s.AddRange(es.Select(Function(e) New SelectedObject(e.ObjectId)))
    Console.WriteLine(s.Count & " found")
    Return New PromptSelectionResult(If(s.Count = 0, PromptStatus.Error, PromptStatus.OK), If(s.Count = 0, Nothing, s))
  End Function
  Public Function GetSelection() As PromptSelectionResult
    Return GetSelection(New PromptSelectionOptions, Nothing)
  End Function
  Public Function GetSelection(filter As SelectionFilter) As PromptSelectionResult
    Return GetSelection(New PromptSelectionOptions, filter)
  End Function
  Public Function GetSelection(options As PromptSelectionOptions, filter As SelectionFilter) As PromptSelectionResult
    Dim a = Take(options.MessageForAdding, "select")
    If a = "cancel" Then Return New PromptSelectionResult(PromptStatus.Cancel, Nothing)
    Dim picked = Space()
    If a <> "all" Then picked = a.Split({" "c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(h) Long.Parse(h, NumberStyles.HexNumber)).Distinct().Select(Function(h) Space().FirstOrDefault(Function(e) e.Hnd = h)).Where(Function(e) e IsNot Nothing)
    picked = picked.Where(Function(e) (filter Is Nothing OrElse filter.Match(e)) AndAlso Not (options.RejectObjectsOnLockedLayers AndAlso If(DirectCast(Db.LT.Find(e.Layer), LayerTableRecord)?.IsLocked, False)))
    Return Result(If(options.SingleOnly, picked.Take(1), picked))
  End Function
  ''' <summary>Entities of the current space whose extents lie wholly inside the window (corners in UCS).</summary>
  Public Function SelectWindow(pt1 As Point3d, pt2 As Point3d) As PromptSelectionResult
    Return SelectWindow(pt1, pt2, Nothing)
  End Function
  Public Function SelectWindow(pt1 As Point3d, pt2 As Point3d, filter As SelectionFilter) As PromptSelectionResult
    Dim a = pt1.TransformBy(CurrentUserCoordinateSystem), b = pt2.TransformBy(CurrentUserCoordinateSystem)
    Return Result(Space().Where(Function(e) (filter Is Nothing OrElse filter.Match(e)) AndAlso e.Pts().All(
      Function(q) q.X >= Math.Min(a.X, b.X) AndAlso q.X <= Math.Max(a.X, b.X) AndAlso q.Y >= Math.Min(a.Y, b.Y) AndAlso q.Y <= Math.Max(a.Y, b.Y))))
  End Function
  Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
    Dim a = Take(options.Message, "point")
    If a = "cancel" Then Return New PromptPointResult(PromptStatus.Cancel, Nothing)
    Dim v = a.Split(","c).Select(Function(t) Double.Parse(t, CultureInfo.InvariantCulture)).Concat({0.0}).ToArray()
    Return New PromptPointResult(PromptStatus.OK, New Point3d(v(0), v(1), v(2)))
  End Function
  Public Function GetPoint(message As String) As PromptPointResult
    Return GetPoint(New PromptPointOptions(message))
  End Function
  Public Sub SetImpliedSelection(selectedObjects As ObjectId())
  End Sub
End Class
End Namespace
