' Stands in for the CAD host's drawing files: part of the stand-in for the CAD host's API. Reads and
' writes the in-memory drawing as plain text.
'
' The drawing text format: one record a line, fields separated by "|"; blank lines and lines starting
' with ";" are skipped. Numbers use the invariant culture, a point is "x,y" (or "x,y,z"), handles are hex.
'   LAYER|name|colorIndex[|locked]          a layer; layer 0 (colour 7) always exists
'   BLOCK|name                              starts a block definition, ended by ENDBLOCK; inside it:
'     ATTDEF|tag|default text|x,y|height    an attribute definition
'     DYNPROP|name|default value            a dynamic property (the block is then dynamic)
'     ... and entity records, whose handle field is ignored (written 0)
'   ENDBLOCK
'   LINE|handle|layer|colorIndex|x1,y1|x2,y2
'   PLINE|handle|layer|colorIndex|x1,y1;x2,y2;...[|closed]
'   TEXT|handle|layer|colorIndex|x,y|height|text
'   INSERT|handle|layer|colorIndex|blockName|x,y|scale|rotation
'     scale: one factor or "sx,sy,sz"; rotation in radians. The records right after it belong to it:
'     ATTRIB|handle|tag|text                an attribute, placed by the block's ATTDEF of that tag
'     DYNPROP|name|value                    a dynamic property value (a number is read as a Double)
' colorIndex: 256 ByLayer, 0 ByBlock, 1-255 ACI. In texts "\" is written "\\" and a line break "\n".
' A block may be used before its BLOCK record. Model-space handles are kept; new objects get the next
' free handle. Writing gives layers, blocks, then model space, without erased objects or comments;
' polyline bulges and widths, text rotation and justification are not kept.
Imports System.Globalization
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Namespace AcadStub
Public NotInheritable Class HostDrawing
  Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture, Handled As String() = {"LINE", "PLINE", "TEXT", "INSERT", "ATTRIB"}
  Public Shared Function Load(path As String) As Database
    Dim db As New Database(False, True)
    db.ReadDwgFile(path, IO.FileShare.Read, False, "")
    Return db
  End Function
  Public Shared Function LoadText(text As String) As Database
    Dim db As New Database(False, True)
    Read(db, text.Split({vbCrLf, vbLf}, StringSplitOptions.None))
    Return db
  End Function
  ''' <summary>Makes the drawing the active document and the working database.</summary>
  Public Shared Function Open(path As String) As Document
    Return Open(Load(path))
  End Function
  Public Shared Function Open(db As Database) As Document
    HostApplicationServices.WorkingDatabase = db
    Application.DocumentManager.MdiActiveDocument = New Document(db)
    Return Application.DocumentManager.MdiActiveDocument
  End Function
  Public Shared Sub Save(db As Database, path As String)
    IO.File.WriteAllText(path, ToText(db))
  End Sub

  Private Shared Function N(s As String) As Double
    Return Double.Parse(s, Inv)
  End Function
  Private Shared Function P(s As String) As Point3d
    Dim v = s.Split(","c).Select(AddressOf N).Concat({0.0}).ToArray()
    Return New Point3d(v(0), v(1), v(2))
  End Function
  Private Shared Function Unescape(f As String(), from As Integer) As String
    Return Text.RegularExpressions.Regex.Replace(String.Join("|", f.Skip(from)), "\\(.)", Function(m) If(m.Value = "\n", vbLf, m.Groups(1).Value))
  End Function

  Friend Shared Sub Read(db As Database, lines As String())
    Dim recs = lines.Select(Function(l, i) New With {.F = l.Trim().Split("|"c), .No = i + 1}).Where(Function(r) r.F(0) <> "" AndAlso Not r.F(0).StartsWith(";")).ToList()
    ' Handles in the file win: the objects already here move above the highest one.
    Dim inBlock = False, top = 0L
    For Each r In recs
      inBlock = (inBlock OrElse r.F(0) = "BLOCK") AndAlso r.F(0) <> "ENDBLOCK"
      If Not inBlock AndAlso Handled.Contains(r.F(0)) Then top = Math.Max(top, Long.Parse(r.F(1), NumberStyles.HexNumber))
    Next
    Dim old = db.Objs.Values.ToList()
    db.Objs.Clear()
    For Each o In old
      top += 1 : o.Hnd = top : db.Objs(top) = o
    Next
    db.NextHandle = top + 1
    Dim space = db.MS, ref As BlockReference = Nothing
    For Each r In recs
      Dim f = r.F, e As Entity = Nothing
      Try
        Dim hv = If(space Is db.MS AndAlso Handled.Contains(f(0)), Long.Parse(f(1), NumberStyles.HexNumber), 0)
        Select Case f(0)
          Case "LAYER"
            Dim l = If(DirectCast(db.LT.Find(f(1)), LayerTableRecord), New LayerTableRecord With {.Name = f(1)})
            If l.Db Is Nothing Then db.Append(l, db.LT)
            l.Ci = CInt(f(2)) : l.IsLocked = f.Length > 3 AndAlso f(3) = "locked"
          Case "BLOCK"
            space = Def(db, f(1))
          Case "ENDBLOCK"
            space = db.MS
          Case "ATTDEF"
            e = New AttributeDefinition With {.Tag = f(1), .TextString = Unescape(f, 2).Split("|"c)(0), .Position = P(f(3)), .AlignmentPoint = P(f(3)), .Height = N(f(4))}
          Case "DYNPROP"
            Dim d As New DynVal With {.Name = f(1), .Value = f(2)}
            Dim v As Double
            If Double.TryParse(f(2), NumberStyles.Float, Inv, v) Then d.Value = v
            Dim lst = If(ref?.Props, If(space IsNot db.MS, space.DynDefs, Nothing))
            If lst Is Nothing Then Throw New FormatException("DYNPROP belongs after an INSERT or inside a BLOCK")
            lst.RemoveAll(Function(x) x.Name = d.Name) : lst.Add(d)
            Continue For
          Case "LINE"
            e = New Line(P(f(4)), P(f(5)))
          Case "PLINE"
            Dim pl As New Polyline With {.Closed = f.Length > 5 AndAlso f(5) = "closed"}
            pl.V.AddRange(f(4).Split(";"c).Select(Function(s) New PVert With {.P = New Point2d(P(s).X, P(s).Y)}))
            e = pl
          Case "TEXT"
            e = New DBText With {.Position = P(f(4)), .AlignmentPoint = P(f(4)), .Height = N(f(5)), .TextString = Unescape(f, 6)}
          Case "INSERT"
            Dim s = f(6).Split(","c).Select(AddressOf N).ToArray()
            e = New BlockReference(P(f(5)), Def(db, f(4)).ObjectId) With {.ScaleFactors = If(s.Length = 1, New Scale3d(s(0)), New Scale3d(s(0), s(1), s(2))), .Rotation = N(f(7))}
          Case "ATTRIB"
            If ref Is Nothing Then Throw New FormatException("ATTRIB belongs after an INSERT")
            Dim a As New AttributeReference With {.Position = ref.Position, .AlignmentPoint = ref.Position, .Layer = ref.Layer}
            Dim d = ref.Btr.Ents.OfType(Of AttributeDefinition).FirstOrDefault(Function(x) x.Tag = f(2))
            If d IsNot Nothing Then a.SetAttributeFromBlock(d, ref.BlockTransform)
            a.Tag = f(2) : a.TextString = Unescape(f, 3)
            db.Append(a, ref, hv)
            Continue For
          Case Else
            Throw New FormatException("unknown record " & f(0))
        End Select
        If e IsNot Nothing AndAlso Not TypeOf e Is AttributeDefinition Then e.Layer = f(2) : e.ColorIndex = CInt(f(3))
        If e IsNot Nothing Then db.Append(e, space, hv)
        ref = TryCast(e, BlockReference)
      Catch ex As Exception When Not ex.Message.StartsWith("line ")
        Throw New FormatException("line " & r.No & ": " & ex.Message, ex)
      End Try
    Next
  End Sub
  Private Shared Function Def(db As Database, name As String) As BlockTableRecord
    Dim b = If(DirectCast(db.BT.Find(name), BlockTableRecord), New BlockTableRecord With {.Name = name})
    If b.Db Is Nothing Then db.Append(b, db.BT)
    Return b
  End Function

  Private Shared Function S(d As Object) As String
    Return If(TypeOf d Is Double, CDbl(d).ToString("R", Inv), CStr(d))
  End Function
  Private Shared Function S(p As Point3d) As String
    Return S(p.X) & "," & S(p.Y) & If(p.Z = 0, "", "," & S(p.Z))
  End Function
  Private Shared Function Esc(t As String) As String
    Return If(t, "").Replace("\", "\\").Replace(vbCrLf, "\n").Replace(vbLf, "\n").Replace(vbCr, "\n")
  End Function
  Public Shared Function ToText(db As Database) As String
    Dim o As New Text.StringBuilder
    For Each l In db.LT.Recs.Cast(Of LayerTableRecord).Where(Function(x) Not x.Erased AndAlso Not (x.Name = "0" AndAlso x.Ci = 7 AndAlso Not x.IsLocked))
      o.Append("LAYER|" & l.Name & "|" & l.Ci & If(l.IsLocked, "|locked", "") & vbLf)
    Next
    For Each b In db.BT.Recs.Cast(Of BlockTableRecord).Where(Function(x) Not x.Erased AndAlso x IsNot db.MS)
      o.Append("BLOCK|" & b.Name & vbLf)
      b.DynDefs.ForEach(Sub(d) o.Append("DYNPROP|" & d.Name & "|" & S(d.Value) & vbLf))
      Write(o, b, "0")
      o.Append("ENDBLOCK" & vbLf)
    Next
    Write(o, db.MS, Nothing)
    Return o.ToString()
  End Function
  Private Shared Sub Write(o As Text.StringBuilder, space As BlockTableRecord, h As String)
    For Each e In space.Ents.Where(Function(x) Not x.Erased)
      Dim head = "|" & If(h, e.Handle.ToString()) & "|" & e.Layer & "|" & e.ColorIndex & "|"
      If TypeOf e Is AttributeDefinition Then
        Dim a = DirectCast(e, AttributeDefinition)
        o.Append("ATTDEF|" & a.Tag & "|" & Esc(a.TextString) & "|" & S(a.Anchor()) & "|" & S(a.Height))
      ElseIf TypeOf e Is DBText Then
        Dim t = DirectCast(e, DBText)
        o.Append("TEXT" & head & S(t.Anchor()) & "|" & S(t.Height) & "|" & Esc(t.TextString))
      ElseIf TypeOf e Is Line Then
        o.Append("LINE" & head & S(DirectCast(e, Line).StartPoint) & "|" & S(DirectCast(e, Line).EndPoint))
      ElseIf TypeOf e Is Polyline Then
        Dim pl = DirectCast(e, Polyline)
        o.Append("PLINE" & head & String.Join(";", pl.V.Select(Function(v) S(v.P.X) & "," & S(v.P.Y))) & If(pl.Closed, "|closed", ""))
      ElseIf TypeOf e Is BlockReference Then
        Dim r = DirectCast(e, BlockReference), c = r.ScaleFactors
        o.Append("INSERT" & head & r.Name & "|" & S(r.Position) & "|" & If(c.X = c.Y AndAlso c.Y = c.Z, S(c.X), S(c.X) & "," & S(c.Y) & "," & S(c.Z)) & "|" & S(r.Rotation))
        For Each a In r.Atts.Where(Function(x) Not x.Erased)
          o.Append(vbLf & "ATTRIB|" & If(h, a.Handle.ToString()) & "|" & a.Tag & "|" & Esc(a.TextString))
        Next
        r.Props.ForEach(Sub(d) o.Append(vbLf & "DYNPROP|" & d.Name & "|" & S(d.Value)))
      End If
      o.Append(vbLf)
    Next
  End Sub
End Class
End Namespace
