' Stands in for the CAD host's API (Autodesk.AutoCAD.DatabaseServices): the in-memory drawing, its ids,
' handles and nested transactions; plain code written for this project from its callers.
Imports Autodesk.AutoCAD.Geometry
Namespace Autodesk.AutoCAD.DatabaseServices
Public Enum OpenMode
  ForRead = 0
  ForWrite = 1
  ForNotify = 2
End Enum

Public Structure Handle
  Public ReadOnly Property Value As Long
  Public Sub New(value As Long)
    Me.Value = value
  End Sub
  Public Overrides Function ToString() As String
    Return Value.ToString("X")
  End Function
End Structure

''' <summary>Names one object of a database; the null id (Nothing) names none.</summary>
Public Structure ObjectId
  Friend ReadOnly O As DBObject
  Friend Sub New(o As DBObject)
    Me.O = o
  End Sub
  Public Shared ReadOnly Property Null As ObjectId
  Public ReadOnly Property IsNull As Boolean
    Get
      Return O Is Nothing
    End Get
  End Property
  Public ReadOnly Property Handle As Handle
    Get
      Return New Handle(If(O?.Hnd, 0))
    End Get
  End Property
  Public ReadOnly Property Database As Database
    Get
      Return O?.Db
    End Get
  End Property
  Public Shared Operator =(a As ObjectId, b As ObjectId) As Boolean
    Return a.O Is b.O
  End Operator
  Public Shared Operator <>(a As ObjectId, b As ObjectId) As Boolean
    Return a.O IsNot b.O
  End Operator
  Public Overrides Function Equals(obj As Object) As Boolean
    Return TypeOf obj Is ObjectId AndAlso DirectCast(obj, ObjectId).O Is O
  End Function
  Public Overrides Function GetHashCode() As Integer
    Return If(O?.GetHashCode(), 0)
  End Function
End Structure

Public Structure TypedValue
  Public ReadOnly Property TypeCode As Short
  Public ReadOnly Property Value As Object
  Public Sub New(typeCode As Integer, value As Object)
    Me.TypeCode = CShort(typeCode) : Me.Value = value
  End Sub
End Structure

Public Structure Extents3d
  Private Has As Boolean
  Public ReadOnly Property MinPoint As Point3d
  Public ReadOnly Property MaxPoint As Point3d
  Public Sub New(min As Point3d, max As Point3d)
    _MinPoint = min : _MaxPoint = max : Has = True
  End Sub
  Public Sub AddPoint(p As Point3d)
    If Not Has Then _MinPoint = p : _MaxPoint = p : Has = True
    _MinPoint = New Point3d(Math.Min(MinPoint.X, p.X), Math.Min(MinPoint.Y, p.Y), Math.Min(MinPoint.Z, p.Z))
    _MaxPoint = New Point3d(Math.Max(MaxPoint.X, p.X), Math.Max(MaxPoint.Y, p.Y), Math.Max(MaxPoint.Z, p.Z))
  End Sub
  Public Sub AddExtents(src As Extents3d)
    If src.Has Then AddPoint(src.MinPoint) : AddPoint(src.MaxPoint)
  End Sub
End Structure

Public Class ObjectIdCollection
  Inherits List(Of ObjectId)
  Public Sub New()
  End Sub
  Public Sub New(values As ObjectId())
    MyBase.New(values)
  End Sub
End Class

Public Structure IdPair
  Public ReadOnly Property Key As ObjectId
  Public ReadOnly Property Value As ObjectId
  Public ReadOnly Property IsCloned As Boolean
  Public ReadOnly Property IsPrimary As Boolean
  Friend Sub New(key As ObjectId, value As ObjectId, primary As Boolean)
    Me.Key = key : Me.Value = value : IsCloned = True : IsPrimary = primary
  End Sub
End Structure

Public Class IdMapping
  Inherits List(Of IdPair)
End Class

Public NotInheritable Class HostApplicationServices
  Public Shared Property WorkingDatabase As Database
End Class

Public Class Database
  Implements IDisposable
  Friend Objs As New Dictionary(Of Long, DBObject), NextHandle As Long = 1, CurLayer As New LayerTableRecord With {.Name = "0"}
  Friend ReadOnly BT As New BlockTable, LT As New LayerTable, MS As New BlockTableRecord With {.Name = "*Model_Space"}
  Public ReadOnly Property TransactionManager As New TransactionManager
  Public Property Filename As String = ""
  Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
    Append(BT, Nothing) : Append(LT, Nothing) : Append(CurLayer, LT) : Append(MS, BT)
  End Sub
  Public ReadOnly Property BlockTableId As ObjectId
    Get
      Return BT.ObjectId
    End Get
  End Property
  Public ReadOnly Property LayerTableId As ObjectId
    Get
      Return LT.ObjectId
    End Get
  End Property
  Public ReadOnly Property CurrentSpaceId As ObjectId
    Get
      Return MS.ObjectId
    End Get
  End Property
  ''' <summary>The current layer, which SetDatabaseDefaults gives; layer 0 at first.</summary>
  Public Property Clayer As ObjectId
    Get
      Return CurLayer.ObjectId
    End Get
    Set(value As ObjectId)
      If Not TypeOf value.O Is LayerTableRecord Then Throw New Runtime.Exception("eInvalidInput: not a layer")
      CurLayer = DirectCast(value.O, LayerTableRecord)
    End Set
  End Property
  Friend Function Append(o As DBObject, owner As DBObject, Optional h As Long = 0) As ObjectId
    If o.Db IsNot Nothing Then Throw New Runtime.Exception("eAlreadyInDb")
    If h = 0 Then h = NextHandle
    If Objs.ContainsKey(h) Then Throw New Runtime.Exception("eDuplicateKey: handle " & h.ToString("X"))
    NextHandle = Math.Max(NextHandle, h + 1)
    o.Db = Me : o.Hnd = h : o.Owner = owner : Objs(h) = o
    If owner IsNot Nothing AndAlso Not owner.Kids.Contains(o) Then owner.Touch() : owner.Kids.Add(o)
    Dim t = TransactionManager.TopTransaction
    If t IsNot Nothing Then t.NewObjs.Add(o) : o.OpenW()
    For Each k In If(o.Kids, {}).Cast(Of DBObject).Where(Function(x) x.Db Is Nothing).ToList()
      Append(k, o)
    Next
    Return o.ObjectId
  End Function
  Public Function GetObjectId(createIfNotFound As Boolean, objHandle As Handle, identifier As Integer) As ObjectId
    Dim o As DBObject = Nothing
    Return If(Objs.TryGetValue(objHandle.Value, o), o.ObjectId, Nothing)
  End Function
  Public Sub DeepCloneObjects(identifiers As ObjectIdCollection, id As ObjectId, mapping As IdMapping, deferXlation As Boolean)
    For Each e In identifiers.Select(Function(i) TryCast(i.O, Entity)).Where(Function(x) x IsNot Nothing)
      CopyEnt(e, id.O, mapping, True)
    Next
  End Sub
  Friend Function CopyEnt(e As Entity, owner As DBObject, map As IdMapping, primary As Boolean) As Entity
    Dim c = DirectCast(e.Clone(), Entity), br = TryCast(e, BlockReference)
    If br IsNot Nothing AndAlso br.Btr.Db IsNot Me Then DirectCast(c, BlockReference).Btr = CopyDef(br.Btr)
    Append(c, owner)
    map?.Add(New IdPair(e.ObjectId, c.ObjectId, primary))
    For Each a In If(br?.Atts, New List(Of AttributeReference)).Where(Function(x) Not x.Erased)
      CopyEnt(a, c, map, False)
    Next
    Return c
  End Function
  Friend Function CopyDef(src As BlockTableRecord) As BlockTableRecord
    Dim r = DirectCast(BT.Find(src.Name), BlockTableRecord)
    If r IsNot Nothing Then Return r
    r = New BlockTableRecord With {.Name = src.Name, .DynDefs = New List(Of DynVal)(src.DynDefs)}
    Append(r, BT)
    For Each e In src.Ents.Where(Function(x) Not x.Erased)
      CopyEnt(e, r, Nothing, True)
    Next
    Return r
  End Function
  Public Sub ReadDwgFile(fileName As String, mode As IO.FileShare, allowCPConversion As Boolean, password As String)
    AcadStub.HostDrawing.Read(Me, IO.File.ReadAllLines(fileName))
    Filename = IO.Path.GetFullPath(fileName)
  End Sub
  ''' <summary>Makes sourceDb's model space (with the blocks it uses) the block blockName here,
  ''' replacing the entities of a block so named; other blocks already here are kept.</summary>
  Public Function Insert(blockName As String, sourceDb As Database, preserveSourceDatabase As Boolean) As ObjectId
    Dim r = DirectCast(BT.Find(blockName), BlockTableRecord)
    If r Is Nothing Then r = New BlockTableRecord With {.Name = blockName} : Append(r, BT)
    For Each e In r.Ents
      e.Touch() : e.Erased = True
    Next
    For Each e In sourceDb.MS.Ents.Where(Function(x) Not x.Erased)
      CopyEnt(e, r, Nothing, True)
    Next
    Return r.ObjectId
  End Function
  Public Sub Dispose() Implements IDisposable.Dispose
  End Sub
End Class

Public Class TransactionManager
  Friend ReadOnly Stack As New List(Of Transaction)
  Public Function StartTransaction() As Transaction
    Stack.Add(New Transaction(Me)) : Return Stack.Last()
  End Function
  Public ReadOnly Property TopTransaction As Transaction
    Get
      Return Stack.LastOrDefault()
    End Get
  End Property
End Class

''' <summary>Ending without Commit undoes what was done while it was the top transaction: new objects leave,
''' objects opened (any mode) or changed get their earlier state back. An inner commit hands its record to the outer one.</summary>
Public Class Transaction
  Implements IDisposable
  Private ReadOnly Tm As TransactionManager
  Friend ReadOnly Snaps As New Dictionary(Of DBObject, DBObject), NewObjs As New HashSet(Of DBObject), Opened As New HashSet(Of DBObject)
  Friend Sub New(tm As TransactionManager)
    Me.Tm = tm
  End Sub
  Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
    Return GetObject(id, mode, False)
  End Function
  Public Function GetObject(id As ObjectId, mode As OpenMode, openErased As Boolean) As DBObject
    If Not Tm.Stack.Contains(Me) Then Throw New Runtime.Exception("eNoActiveTransactions")
    If id.IsNull Then Throw New Runtime.Exception("eNullObjectId")
    If id.O.Db Is Nothing Then Throw New Runtime.Exception("eUnknownHandle")
    If id.O.Erased AndAlso Not openErased Then Throw New Runtime.Exception("eWasErased")
    id.O.Touch()
    If mode = OpenMode.ForWrite Then id.O.OpenW()
    Return id.O
  End Function
  Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
  End Sub
  Public Sub Commit()
    If Tm.TopTransaction IsNot Me Then Throw New Runtime.Exception("eNotTopTransaction")
    Tm.Stack.Remove(Me)
    Dim p = Tm.TopTransaction
    If p Is Nothing Then Close() : Return
    For Each kv In Snaps.Where(Function(x) Not p.Snaps.ContainsKey(x.Key) AndAlso Not p.NewObjs.Contains(x.Key))
      p.Snaps.Add(kv.Key, kv.Value)
    Next
    p.NewObjs.UnionWith(NewObjs) : p.Opened.UnionWith(Opened)
  End Sub
  Private Sub Close()
    For Each o In Opened
      o.WOpen = Tm.Stack.Any(Function(t) t.Opened.Contains(o))
    Next
  End Sub
  Public Sub Abort()
    While Tm.Stack.Contains(Me) AndAlso Tm.TopTransaction IsNot Me
      Tm.TopTransaction.Abort()
    End While
    If Not Tm.Stack.Remove(Me) Then Return
    For Each o In NewObjs
      o.Owner?.Kids.Remove(o) : o.Db?.Objs.Remove(o.Hnd) : o.Db = Nothing : o.Owner = Nothing : o.Hnd = 0
    Next
    For Each kv In Snaps
      kv.Key.Restore(kv.Value)
    Next
    Close()
  End Sub
  Public Sub Dispose() Implements IDisposable.Dispose
    Abort()
  End Sub
End Class
End Namespace
