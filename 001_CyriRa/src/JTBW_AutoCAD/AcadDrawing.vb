Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace JTBW_AutoCAD
''' <summary>
''' One drawing seen through one open transaction.
''' </summary>
Public Class AcadDrawing
    Public ReadOnly Database As Database
    Public ReadOnly Transaction As Transaction

    Public Sub New(ByVal db As Database, ByVal tr As Transaction)
        Database = db
        Transaction = tr
    End Sub

    Public Function CurSpace(ByVal mode As OpenMode) As BlockTableRecord
        Return CType(Transaction.GetObject(Database.CurrentSpaceId, mode), BlockTableRecord)
    End Function

    Public Function Layers(ByVal mode As OpenMode) As LayerTable
        Return CType(Transaction.GetObject(Database.LayerTableId, mode), LayerTable)
    End Function

    ''' <summary>
    ''' The definition of the block kept in the file, named by the file name without its extension.
    ''' The drawing's own definition is used when it has one, unless redefine asks for the file's.
    ''' </summary>
    Friend Function LoadDefinition(ByVal blockFile As String, ByVal redefine As Boolean) As ObjectId
        Dim name As String = IO.Path.GetFileNameWithoutExtension(blockFile)
        Dim table As BlockTable = CType(Transaction.GetObject(Database.BlockTableId, OpenMode.ForRead), BlockTable)
        If table.Has(name) AndAlso Not redefine Then Return table(name)
        Using source As New Database(False, True)
            source.ReadDwgFile(blockFile, IO.FileShare.Read, True, "")
            Return Database.Insert(name, source, True)
        End Using
    End Function
End Class

''' <summary>
''' A block table record (a space or a block definition) that entities are added to.
''' </summary>
Public Class AcadBlock
    Public ReadOnly Record As BlockTableRecord
    Public ReadOnly Drawing As AcadDrawing

    Public Sub New(ByVal record As BlockTableRecord, ByVal drawing As AcadDrawing)
        Me.Record = record
        Me.Drawing = drawing
    End Sub

    Public Function AddLine(ByVal startPoint As Point3d, ByVal endPoint As Point3d) As Line
        Dim newLine As New Line(startPoint, endPoint)
        Append(newLine)
        Return newLine
    End Function

    Private Sub Append(ByVal ent As Entity)
        ent.SetDatabaseDefaults(Drawing.Database)
        Record.AppendEntity(ent)
        Drawing.Transaction.AddNewlyCreatedDBObject(ent, True)
    End Sub

    ''' <summary>
    ''' Inserts the block of the file at the point, with uniform scale and rotation in radians. Its
    ''' attribute definitions become attributes holding their default texts. The reference is
    ''' returned open for write, or downgraded to read when mode asks for it.
    ''' </summary>
    Public Function InsertBlock(ByVal blockFile As String, ByVal position As Point3d, ByVal scale As Double, ByVal rotation As Double, ByVal mode As OpenMode, ByVal redefine As Boolean) As BlockReference
        Dim definitionId As ObjectId = Drawing.LoadDefinition(blockFile, redefine)
        Dim blockRef As New BlockReference(position, definitionId)
        blockRef.ScaleFactors = New Scale3d(scale)
        blockRef.Rotation = rotation
        Append(blockRef)
        Dim definition As BlockTableRecord = CType(Drawing.Transaction.GetObject(definitionId, OpenMode.ForRead), BlockTableRecord)
        For Each id As ObjectId In definition
            Dim attDef As AttributeDefinition = TryCast(Drawing.Transaction.GetObject(id, OpenMode.ForRead), AttributeDefinition)
            If attDef IsNot Nothing AndAlso Not attDef.Constant Then
                Dim att As New AttributeReference()
                att.SetAttributeFromBlock(attDef, blockRef.BlockTransform)
                blockRef.AttributeCollection.AppendAttribute(att)
                Drawing.Transaction.AddNewlyCreatedDBObject(att, True)
            End If
        Next
        If mode = OpenMode.ForRead Then blockRef.DowngradeOpen()
        Return blockRef
    End Function
End Class

''' <summary>
''' A block reference with its attributes and dynamic properties read and written by name. Names
''' are compared without regard to case, as the host does for tags.
''' </summary>
Public Class AcadBlockReference
    Public ReadOnly BlockReference As BlockReference
    Public ReadOnly Drawing As AcadDrawing

    Public Sub New(ByVal blockRef As BlockReference, ByVal drawing As AcadDrawing)
        BlockReference = blockRef
        Me.Drawing = drawing
    End Sub

    ''' <summary>
    ''' The definition's name; for a dynamic block, the name of the dynamic definition.
    ''' </summary>
    Public ReadOnly Property EffectiveName As String
        Get
            If Not BlockReference.IsDynamicBlock Then Return BlockReference.Name
            Return CType(Drawing.Transaction.GetObject(BlockReference.DynamicBlockTableRecord, OpenMode.ForRead), BlockTableRecord).Name
        End Get
    End Property

    ''' <summary>
    ''' The ids of the attributes with this tag, in block order. A value other than Nothing is
    ''' written into each of them.
    ''' </summary>
    Public Function GetAtts(ByVal tag As String, ByVal value As String) As List(Of ObjectId)
        Dim ids As New List(Of ObjectId)
        For Each id As ObjectId In BlockReference.AttributeCollection
            Dim att As AttributeReference = CType(Drawing.Transaction.GetObject(id, OpenMode.ForRead), AttributeReference)
            If String.Equals(att.Tag, tag, StringComparison.OrdinalIgnoreCase) Then
                If value IsNot Nothing Then
                    att.UpgradeOpen()
                    att.TextString = value
                End If
                ids.Add(id)
            End If
        Next
        Return ids
    End Function

    ''' <summary>
    ''' The text of the first attribute with this tag, or an empty text when there is none.
    ''' </summary>
    Public Function GetAttString(ByVal tag As String) As String
        Dim ids As List(Of ObjectId) = GetAtts(tag, Nothing)
        If ids.Count = 0 Then Return ""
        Return CType(Drawing.Transaction.GetObject(ids(0), OpenMode.ForRead), AttributeReference).TextString
    End Function

    ''' <summary>
    ''' The value of the dynamic property with this name, after writing value when it is not
    ''' Nothing. Nothing when the block has no such property.
    ''' </summary>
    Public Function GetDynProp(ByVal name As String, ByVal value As Object) As Object
        For Each prop As DynamicBlockReferenceProperty In BlockReference.DynamicBlockReferencePropertyCollection
            If String.Equals(prop.PropertyName, name, StringComparison.OrdinalIgnoreCase) Then
                If value IsNot Nothing Then prop.Value = value
                Return prop.Value
            End If
        Next
        Return Nothing
    End Function
End Class
End Namespace
