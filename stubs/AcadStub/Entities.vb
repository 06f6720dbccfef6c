' Stands in for the CAD host's API (Autodesk.AutoCAD.DatabaseServices): objects, entities, blocks and
' layers of the in-memory drawing; plain code written for this project from its callers.
Imports System.Math
Imports System.Reflection
Imports Autodesk.AutoCAD.Geometry
Namespace Autodesk.AutoCAD.DatabaseServices
''' <summary>Opening it, erasing, transforming or appending to it files its state in the top transaction
''' (once); an abort brings that state back. Nothing refuses a change to an object opened for read.</summary>
Public MustInherit Class DBObject
  Friend Db As Database, Hnd As Long, Owner As DBObject, Erased, WOpen As Boolean
  Public ReadOnly Property ObjectId As ObjectId
    Get
      Return If(Db Is Nothing, Nothing, New ObjectId(Me))
    End Get
  End Property
  Public ReadOnly Property Handle As Handle
    Get
      Return New Handle(Hnd)
    End Get
  End Property
  Public ReadOnly Property OwnerId As ObjectId
    Get
      Return If(Owner Is Nothing, Nothing, Owner.ObjectId)
    End Get
  End Property
  Public ReadOnly Property Database As Database
    Get
      Return Db
    End Get
  End Property
  Public ReadOnly Property IsErased As Boolean
    Get
      Return Erased
    End Get
  End Property
  Public ReadOnly Property IsWriteEnabled As Boolean
    Get
      Return Db Is Nothing OrElse WOpen
    End Get
  End Property
  Public Overridable Sub [Erase]()
    If Db Is Nothing Then Throw New Runtime.Exception("eNotInDatabase")
    Touch() : Erased = True
  End Sub
  Public Sub UpgradeOpen()
    If Db IsNot Nothing Then OpenW()
  End Sub
  Public Sub DowngradeOpen()
    WOpen = False
  End Sub
  Public Overridable Function Clone() As Object
    Dim c = Snap()
    c.Db = Nothing : c.Hnd = 0 : c.Owner = Nothing : c.Erased = False : c.WOpen = False
    Return c
  End Function
  Friend Function Kids() As IList
    If TypeOf Me Is BlockTableRecord Then Return DirectCast(Me, BlockTableRecord).Ents
    If TypeOf Me Is BlockReference Then Return DirectCast(Me, BlockReference).Atts
    Return TryCast(Me, SymbolTable)?.Recs
  End Function
  Friend Sub OpenW()
    WOpen = True : Touch()
    Db.TransactionManager.TopTransaction?.Opened.Add(Me)
  End Sub
  Friend Sub Touch()
    Dim t = Db?.TransactionManager.TopTransaction
    If t IsNot Nothing AndAlso Not t.NewObjs.Contains(Me) AndAlso Not t.Snaps.ContainsKey(Me) Then t.Snaps.Add(Me, Snap())
  End Sub
  Private Function Snap() As DBObject
    Dim c = DirectCast(MemberwiseClone(), DBObject)
    CopyFields(Me, c) : Return c
  End Function
  Friend Sub Restore(s As DBObject)
    Dim w = WOpen
    CopyFields(s, Me) : WOpen = w
  End Sub
  Private Shared Sub CopyFields(src As Object, dst As Object)
    Dim t = src.GetType()
    While t IsNot GetType(Object)
      For Each f In t.GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly)
        Dim v = f.GetValue(src)
        If TypeOf v Is IList Then v = Activator.CreateInstance(v.GetType(), v)
        f.SetValue(dst, v)
      Next
      t = t.BaseType
    End While
  End Sub
End Class

Public MustInherit Class Entity
  Inherits DBObject
  Public Property Layer As String = "0"
  Public Property ColorIndex As Integer = 256
  Public Property Color As Colors.Color
    Get
      Return Colors.Color.FromIndex(ColorIndex)
    End Get
    Set(value As Colors.Color)
      ColorIndex = value.ColorIndex
    End Set
  End Property
  Public ReadOnly Property GeometricExtents As Extents3d
    Get
      Dim p = Pts(), x As Extents3d
      If p.Count = 0 Then Throw New Runtime.Exception("eInvalidExtents")
      For Each q In p
        x.AddPoint(q)
      Next
      Return x
    End Get
  End Property
  Public Sub SetDatabaseDefaults()
    SetDatabaseDefaults(If(Db, HostApplicationServices.WorkingDatabase))
  End Sub
  Public Sub SetDatabaseDefaults(sourceDatabase As Database)
    Layer = If(sourceDatabase?.CurLayer.Name, "0") : ColorIndex = 256
  End Sub
  Public Sub TransformBy(transform As Matrix3d)
    Touch() : Xform(transform)
  End Sub
  Friend MustOverride Sub Xform(m As Matrix3d)
  Friend MustOverride Function Pts() As List(Of Point3d)
  Friend Function Dxf() As String
    Return {"LINE", "LWPOLYLINE", "TEXT", "ATTDEF", "ATTRIB", "INSERT"}(Array.IndexOf({"Line", "Polyline", "DBText", "AttributeDefinition", "AttributeReference", "BlockReference"}, Me.GetType().Name))
  End Function
End Class

Public Class Line
  Inherits Entity
  Public Property StartPoint As Point3d
  Public Property EndPoint As Point3d
  Public Sub New()
  End Sub
  Public Sub New(pointer1 As Point3d, pointer2 As Point3d)
    StartPoint = pointer1 : EndPoint = pointer2
  End Sub
  Friend Overrides Sub Xform(m As Matrix3d)
    StartPoint = StartPoint.TransformBy(m) : EndPoint = EndPoint.TransformBy(m)
  End Sub
  Friend Overrides Function Pts() As List(Of Point3d)
    Return New List(Of Point3d) From {StartPoint, EndPoint}
  End Function
End Class

Friend Structure PVert
  Public P As Point2d, Bulge As Double
End Structure

Public Class Polyline
  Inherits Entity
  Friend V As New List(Of PVert)
  Public Property Closed As Boolean
  Public Sub New()
  End Sub
  Public Sub New(vertices As Integer)
  End Sub
  Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
    V.Insert(index, New PVert With {.P = pt, .Bulge = bulge})
  End Sub
  Public ReadOnly Property NumberOfVertices As Integer
    Get
      Return V.Count
    End Get
  End Property
  Public Function GetPoint2dAt(index As Integer) As Point2d
    Return V(index).P
  End Function
  Public Function GetPoint3dAt(value As Integer) As Point3d
    Return New Point3d(V(value).P.X, V(value).P.Y, 0)
  End Function
  Friend Overrides Sub Xform(m As Matrix3d)
    Dim a = New Vector3d(1, 0, 0).TransformBy(m), b = New Vector3d(0, 1, 0).TransformBy(m)
    For i = 0 To V.Count - 1
      Dim p = GetPoint3dAt(i).TransformBy(m), x = V(i)
      x.P = New Point2d(p.X, p.Y) : x.Bulge *= Sign(a.X * b.Y - a.Y * b.X)
      V(i) = x
    Next
  End Sub
  Friend Overrides Function Pts() As List(Of Point3d)
    Return Enumerable.Range(0, V.Count).Select(AddressOf GetPoint3dAt).ToList()
  End Function
End Class

Public Enum AttachmentPoint
  BaseLeft = 0
  BaseCenter = 1
  BaseRight = 2
  TopLeft = 6
  MiddleLeft = 9
  MiddleCenter = 10
  BottomLeft = 12
End Enum

''' <summary>Single-line text: Position is the anchor for BaseLeft, AlignmentPoint for any other Justify.</summary>
Public Class DBText
  Inherits Entity
  Public Property Position As Point3d
  Public Property AlignmentPoint As Point3d
  Public Property Height As Double
  Public Property Rotation As Double
  Public Property TextString As String = ""
  Public Property Justify As AttachmentPoint
  Friend Function Anchor() As Point3d
    Return If(Justify = AttachmentPoint.BaseLeft, Position, AlignmentPoint)
  End Function
  Friend Overrides Sub Xform(m As Matrix3d)
    Dim d = New Vector3d(Cos(Rotation), Sin(Rotation), 0).TransformBy(m), u = New Vector3d(-Sin(Rotation), Cos(Rotation), 0).TransformBy(m)
    Position = Position.TransformBy(m) : AlignmentPoint = AlignmentPoint.TransformBy(m) : Height *= Sqrt(u.X ^ 2 + u.Y ^ 2)
    Rotation = Atan2(d.Y, d.X) : If Rotation < 0 Then Rotation += 2 * PI
  End Sub
  Friend Overrides Function Pts() As List(Of Point3d)
    Dim j = CInt(Justify), w = 0.6 * Height * If(TextString, "").Length, a = Anchor(), c = Cos(Rotation), s = Sin(Rotation)
    Dim hx = If(j <= 2, j, (j - 6) Mod 3) * 0.5, vy = If(j <= 2, 0, {1, 0.5, 0}((j - 6) \ 3))
    Return {0, 1, 2, 3}.Select(Function(k)
                   Dim x = (If(k = 1 OrElse k = 2, 1, 0) - hx) * w, y = (If(k >= 2, 1, 0) - vy) * Height
                   Return New Point3d(a.X + x * c - y * s, a.Y + x * s + y * c, a.Z)
                 End Function).ToList()
  End Function
End Class

Public Class AttributeDefinition
  Inherits DBText
  Public Property Tag As String = ""
  Public Property Prompt As String = ""
  Public Property Constant As Boolean
  Public Property Invisible As Boolean
End Class

Public Class AttributeReference
  Inherits DBText
  Public Property Tag As String = ""
  Public Property Invisible As Boolean
  Public Sub SetAttributeFromBlock(attDef As AttributeDefinition, blockTransform As Matrix3d)
    Tag = attDef.Tag : Invisible = attDef.Invisible : TextString = attDef.TextString : Layer = attDef.Layer : ColorIndex = attDef.ColorIndex
    Position = attDef.Position : AlignmentPoint = attDef.AlignmentPoint : Height = attDef.Height : Rotation = attDef.Rotation : Justify = attDef.Justify
    Xform(blockTransform)
  End Sub
End Class

Public Class SequenceEnd
  Inherits DBObject
End Class

Friend Structure DynVal
  Public Name As String, Value As Object
End Structure

Public Class DynamicBlockReferenceProperty
  Private ReadOnly R As BlockReference
  Public ReadOnly Property PropertyName As String
  Public ReadOnly Property [ReadOnly] As Boolean = False
  Friend Sub New(r As BlockReference, name As String)
    Me.R = r : PropertyName = name
  End Sub
  Public Property Value As Object
    Get
      Return R.All().First(Function(d) d.Name = PropertyName).Value
    End Get
    Set(v As Object)
      R.Touch()
      Dim d As New DynVal With {.Name = PropertyName, .Value = If(IsNumeric(v) AndAlso Not TypeOf v Is String, CDbl(v), v)}
      Dim i = R.Props.FindIndex(Function(x) x.Name = PropertyName)
      If i < 0 Then R.Props.Add(d) Else R.Props(i) = d
    End Set
  End Property
End Class

Public Class DynamicBlockReferencePropertyCollection
  Inherits List(Of DynamicBlockReferenceProperty)
End Class

Public Class AttributeCollection
  Inherits List(Of ObjectId)
  Private ReadOnly R As BlockReference
  Friend Sub New(r As BlockReference)
    Me.R = r : AddRange(r.Atts.Where(Function(a) Not a.Erased).Select(Function(a) a.ObjectId))
  End Sub
  Public Function AppendAttribute(attributeToAdd As AttributeReference) As ObjectId
    Add(If(R.Db Is Nothing, Nothing, R.Db.Append(attributeToAdd, R)))
    If R.Db Is Nothing Then R.Atts.Add(attributeToAdd)
    Return Last()
  End Function
End Class

Public Class BlockReference
  Inherits Entity
  Friend Btr As BlockTableRecord, Atts As New List(Of AttributeReference), Props As New List(Of DynVal)
  Public Property Position As Point3d
  Public Property ScaleFactors As New Scale3d(1)
  Public Property Rotation As Double
  Public Sub New(position As Point3d, blockTableRecord As ObjectId)
    Me.Position = position : Btr = TryCast(blockTableRecord.O, BlockTableRecord)
    If Btr Is Nothing Then Throw New Runtime.Exception("eInvalidInput: not a block definition")
  End Sub
  Friend Function All() As List(Of DynVal)
    Dim r = Btr.DynDefs.Select(Function(d) Props.Concat({d}).First(Function(x) x.Name = d.Name)).ToList()
    r.AddRange(Props.Where(Function(x) Not r.Any(Function(d) d.Name = x.Name)))
    Return r
  End Function
  Public ReadOnly Property Name As String
    Get
      Return Btr.Name
    End Get
  End Property
  Public ReadOnly Property BlockTableRecord As ObjectId
    Get
      Return Btr.ObjectId
    End Get
  End Property
  Public ReadOnly Property IsDynamicBlock As Boolean
    Get
      Return Btr.IsDynamicBlock
    End Get
  End Property
  Public ReadOnly Property DynamicBlockTableRecord As ObjectId
    Get
      Return Btr.ObjectId
    End Get
  End Property
  Public ReadOnly Property AttributeCollection As AttributeCollection
    Get
      Return New AttributeCollection(Me)
    End Get
  End Property
  Public ReadOnly Property DynamicBlockReferencePropertyCollection As DynamicBlockReferencePropertyCollection
    Get
      Dim c As New DynamicBlockReferencePropertyCollection
      c.AddRange(All().Select(Function(d) New DynamicBlockReferenceProperty(Me, d.Name)))
      Return c
    End Get
  End Property
  Public ReadOnly Property BlockTransform As Matrix3d
    Get
      Dim c = Cos(Rotation), s = Sin(Rotation), k = ScaleFactors
      Return Matrix3d.Displacement(New Vector3d(Position.X, Position.Y, Position.Z)) * Matrix3d.About({c * k.X, -s * k.Y, 0, s * k.X, c * k.Y, 0, 0, 0, k.Z}, Point3d.Origin)
    End Get
  End Property
  Public Sub ExplodeToOwnerSpace()
    If Db Is Nothing OrElse Owner Is Nothing Then Throw New Runtime.Exception("eNotInDatabase")
    For Each en In Btr.Ents.Where(Function(x) Not x.Erased AndAlso Not TypeOf x Is AttributeDefinition).ToList()
      Db.CopyEnt(en, Owner, Nothing, True).Xform(BlockTransform)
    Next
  End Sub
  Public Overrides Sub [Erase]()
    MyBase.Erase()
    For Each a In Atts
      a.Touch() : a.Erased = True
    Next
  End Sub
  Public Overrides Function Clone() As Object
    Dim c = DirectCast(MyBase.Clone(), BlockReference)
    c.Atts.Clear() : Return c
  End Function
  ''' <summary>Kept as position, rotation and scale; a mirror gives a negative X scale.</summary>
  Friend Overrides Sub Xform(m As Matrix3d)
    Dim c = Cos(Rotation), s = Sin(Rotation), k = ScaleFactors
    Dim a = New Vector3d(c * k.X, s * k.X, 0).TransformBy(m), b = New Vector3d(-s * k.Y, c * k.Y, 0).TransformBy(m)
    Dim lx = Sqrt(a.X ^ 2 + a.Y ^ 2) * Sign(a.X * b.Y - a.Y * b.X)
    Position = Position.TransformBy(m)
    Rotation = Atan2(-b.X, b.Y) : If Rotation < 0 Then Rotation += 2 * PI
    ScaleFactors = New Scale3d(lx, Sqrt(b.X ^ 2 + b.Y ^ 2), New Vector3d(0, 0, k.Z).TransformBy(m).Z)
    For Each t In Atts
      t.Touch() : t.Xform(m)
    Next
  End Sub
  Friend Overrides Function Pts() As List(Of Point3d)
    Dim m = BlockTransform
    Dim r = Btr.Ents.Where(Function(x) Not x.Erased AndAlso Not TypeOf x Is AttributeDefinition).SelectMany(Function(x) x.Pts()).Select(Function(p) p.TransformBy(m)).ToList()
    If r.Count = 0 Then r.Add(Position)
    Return r
  End Function
End Class

Public MustInherit Class SymbolTableRecord
  Inherits DBObject
  Public Property Name As String = ""
End Class

Public MustInherit Class SymbolTable
  Inherits DBObject
  Implements IEnumerable
  Friend Recs As New List(Of SymbolTableRecord)
  Friend Function Find(key As String) As SymbolTableRecord
    Return Recs.FirstOrDefault(Function(r) Not r.Erased AndAlso String.Equals(r.Name, key, StringComparison.OrdinalIgnoreCase))
  End Function
  Public Function Has(key As String) As Boolean
    Return Find(key) IsNot Nothing
  End Function
  Default Public ReadOnly Property Item(key As String) As ObjectId
    Get
      Dim r = Find(key)
      If r Is Nothing Then Throw New Runtime.Exception("eKeyNotFound: " & key)
      Return r.ObjectId
    End Get
  End Property
  Public Function Add(value As SymbolTableRecord) As ObjectId
    If Has(value.Name) Then Throw New Runtime.Exception("eDuplicateRecordName: " & value.Name)
    Return Db.Append(value, Me)
  End Function
  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return Recs.Where(Function(r) Not r.Erased).Select(Function(r) r.ObjectId).GetEnumerator()
  End Function
End Class

Public Class BlockTable
  Inherits SymbolTable
End Class

Public Class LayerTable
  Inherits SymbolTable
End Class

''' <summary>A block definition (or model space); enumerates the ids of its entities not erased, in order.</summary>
Public Class BlockTableRecord
  Inherits SymbolTableRecord
  Implements IEnumerable
  Friend Ents As New List(Of Entity), DynDefs As New List(Of DynVal)
  Public Function AppendEntity(entity As Entity) As ObjectId
    If Db IsNot Nothing Then Return Db.Append(entity, Me)
    Ents.Add(entity) : Return Nothing
  End Function
  Public ReadOnly Property HasAttributeDefinitions As Boolean
    Get
      Return Ents.Any(Function(e) Not e.Erased AndAlso TypeOf e Is AttributeDefinition)
    End Get
  End Property
  Public ReadOnly Property IsDynamicBlock As Boolean
    Get
      Return DynDefs.Count > 0
    End Get
  End Property
  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return Ents.Where(Function(e) Not e.Erased).Select(Function(e) e.ObjectId).ToList().GetEnumerator()
  End Function
End Class

Public Class LayerTableRecord
  Inherits SymbolTableRecord
  Friend Ci As Integer = 7
  Public Property IsLocked As Boolean
  Public Property Color As Colors.Color
    Get
      Return Colors.Color.FromIndex(Ci)
    End Get
    Set(value As Colors.Color)
      Ci = value.ColorIndex
    End Set
  End Property
End Class
End Namespace
