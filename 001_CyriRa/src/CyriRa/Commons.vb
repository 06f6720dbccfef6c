Imports System.Globalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports JTBW_AutoCAD
Imports Toolbox
Imports ThisApplication = Autodesk.AutoCAD.ApplicationServices.Application

Namespace CyriRa
''' <summary>
''' Lengths, comparisons, the rebar settings and the drawing helpers shared by both parts. Lengths
''' are in drawing units: inches when the setting is imperial, millimetres otherwise.
''' </summary>
Public Module Commons

#Region "Settings"
    Public Property Settings_Imperial As Boolean
        Get
            Return My.Settings.Imperial
        End Get
        Set(ByVal value As Boolean)
            My.Settings.Imperial = value
        End Set
    End Property

    Public Property Settings_RebarSymbolI As String
        Get
            Return My.Settings.RebarSymbolI
        End Get
        Set(ByVal value As String)
            My.Settings.RebarSymbolI = value
        End Set
    End Property

    Public Property Settings_RebarSymbolM As String
        Get
            Return My.Settings.RebarSymbolM
        End Get
        Set(ByVal value As String)
            My.Settings.RebarSymbolM = value
        End Set
    End Property

    Public Property Settings_RebarTableTitle As String
        Get
            Return My.Settings.RebarTableTitle
        End Get
        Set(ByVal value As String)
            My.Settings.RebarTableTitle = value
        End Set
    End Property

    ''' <summary>
    ''' The rebar symbol of the unit system in use.
    ''' </summary>
    Public Function Settings_RebarSymbolCurrent() As String
        Return If(Settings_Imperial, Settings_RebarSymbolI, Settings_RebarSymbolM)
    End Function

    Public Sub Settings_Save()
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' The stock length of a bar.
    ''' </summary>
    Public ReadOnly Property MaxLength As Double
        Get
            Return My.Settings.MaxLength
        End Get
    End Property

    Public Function RebarCalloutExample(ByVal imperial As Boolean, ByVal symbol As String) As String
        Return "2" & symbol & If(imperial, "5 X 12'-6""", "16 X 3800")
    End Function
#End Region

#Region "Lengths"
    ''' <summary>
    ''' Reads a length into drawing units. Text with a foot or inch mark is feet and inches, such as
    ''' 12'-6 1/2". A plain number is millimetres when plainIsMetric is True and inches otherwise.
    ''' Text that is no length throws a FormatException.
    ''' </summary>
    Public Function ValX(ByVal text As String, ByVal plainIsMetric As Boolean) As Double
        text = text.Trim
        If text.Contains("'") OrElse text.Contains("""") Then
            Dim inches As Double
            Dim feetMark As Integer = text.IndexOf("'"c)
            If feetMark >= 0 Then
                inches = 12 * ParseNumber(text.Substring(0, feetMark))
                text = text.Substring(feetMark + 1).Trim.TrimStart("-"c)
            End If
            inches += ParseNumber(text.Replace("""", ""))
            Return If(Settings_Imperial, inches, inches * 25.4)
        End If
        Dim value As Double = ParseNumber(text)
        If plainIsMetric And Settings_Imperial Then Return value / 25.4
        If Not plainIsMetric And Not Settings_Imperial Then Return value * 25.4
        Return value
    End Function

    ''' <summary>
    ''' A number with an optional fraction, such as 6, 6.5, 1/2 or 6 1/2; empty text is 0.
    ''' </summary>
    Private Function ParseNumber(ByVal text As String) As Double
        Dim total As Double
        For Each part As String In text.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
            Dim slash As Integer = part.IndexOf("/"c)
            If slash > 0 Then
                total += Double.Parse(part.Substring(0, slash), CultureInfo.InvariantCulture) / Double.Parse(part.Substring(slash + 1), CultureInfo.InvariantCulture)
            Else
                total += Double.Parse(part, NumberStyles.Float, CultureInfo.InvariantCulture)
            End If
        Next
        Return total
    End Function

    ''' <summary>
    ''' Reads a length typed in the drawing's unit system; text that is no length gives 0.
    ''' </summary>
    Public Function Text2Length(ByVal text As String) As Double
        Try
            Return ValX(text, Not Settings_Imperial)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Writes a length in drawing units, rounded to decimals places. In imperial units
    ''' architectural gives feet and inches, and withUnits adds the inch mark.
    ''' </summary>
    Public Function Length2Text(ByVal length As Double, ByVal architectural As Boolean, ByVal withUnits As Boolean, ByVal decimals As Integer) As String
        If Settings_Imperial And architectural Then Return LengthToArchitecture(length, False, False, 16, False, Not withUnits)
        Dim text As String = Math.Round(length, decimals).ToString(CultureInfo.InvariantCulture)
        If Settings_Imperial And withUnits Then text &= """"
        Return text
    End Function

    ''' <summary>
    ''' Writes inches as feet and inches with fractions rounded to 1/denominator, such as 12'-6 1/2".
    ''' Zero feet or zero inches are left out unless asked for.
    ''' </summary>
    Public Function LengthToArchitecture(ByVal inches As Double, ByVal alwaysShowFeet As Boolean, ByVal alwaysShowInches As Boolean, ByVal denominator As Integer, ByVal withSpaces As Boolean, ByVal noInchMark As Boolean) As String
        Dim steps As Long = CLng(Math.Round(Math.Abs(inches) * denominator))
        Dim feet As Long = steps \ (12 * denominator)
        steps -= feet * 12 * denominator
        Dim rest As Long = steps Mod denominator
        Dim inchText As String = (steps \ denominator).ToString
        If rest > 0 Then
            Dim common As Long = denominator
            Dim other As Long = rest
            Do While other > 0
                Dim r As Long = common Mod other
                common = other
                other = r
            Loop
            inchText = If(steps \ denominator > 0, inchText & " ", "") & (rest \ common) & "/" & (denominator \ common)
        End If
        If Not noInchMark Then inchText &= """"
        Dim showFeet As Boolean = alwaysShowFeet OrElse feet > 0
        Dim showInches As Boolean = alwaysShowInches OrElse steps > 0 OrElse Not showFeet
        Dim text As String = If(inches < 0, "-", "") & If(showFeet, feet & "'", "")
        If showFeet And showInches Then text &= If(withSpaces, " - ", "-")
        If showInches Then text &= inchText
        Return text
    End Function

    Public Function ConvertInchToMetric(ByVal inches As Double, ByVal decimals As Integer) As Double
        Return Math.Round(inches * 25.4, decimals)
    End Function
#End Region

#Region "Comparisons"
    Public Function EqualX(ByVal first As Double, ByVal second As Double, ByVal tolerance As Double) As Boolean
        Return Math.Abs(first - second) <= tolerance
    End Function

    ''' <summary>
    ''' True when the two spans, each given by its ends in any order, share more than tolerance; a
    ''' negative tolerance also accepts spans that far apart.
    ''' </summary>
    Public Function HorzOverlap(ByVal start1 As Double, ByVal end1 As Double, ByVal start2 As Double, ByVal end2 As Double, ByVal tolerance As Double) As Boolean
        Return Math.Min(Math.Max(start1, end1), Math.Max(start2, end2)) - Math.Max(Math.Min(start1, end1), Math.Min(start2, end2)) > tolerance
    End Function

    ''' <summary>
    ''' True when the two segments share a stretch of X; touching ends do not count.
    ''' </summary>
    Public Function HorzOverlap(ByVal start1 As Point3d, ByVal end1 As Point3d, ByVal start2 As Point3d, ByVal end2 As Point3d) As Boolean
        Return HorzOverlap(start1.X, end1.X, start2.X, end2.X, 0)
    End Function
#End Region

#Region "Drawing"
    ''' <summary>
    ''' Shows the text, or keeps it for later while message boxes are held.
    ''' </summary>
    Public Sub MessageBoxShow(ByVal text As String)
        If Commons1.MessagesHeld Then
            Commons1.HeldMessages.Add(text)
        Else
            MessageBox.Show(text)
        End If
    End Sub

    ''' <summary>
    ''' A file of the support folder, the parent of the add-in folder; rooted paths stay as they are.
    ''' </summary>
    Public Function ConvertToFullPath(ByVal fileName As String) As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(My.Application.Info.DirectoryPath), fileName)
    End Function

    ''' <summary>
    ''' Sets the block's uniform scale, keeping a mirrored axis mirrored.
    ''' </summary>
    Public Sub SetBlockScale(ByVal blockRef As AcadBlockReference, ByVal scale As Double)
        Dim factors As Scale3d = blockRef.BlockReference.ScaleFactors
        blockRef.BlockReference.UpgradeOpen()
        blockRef.BlockReference.ScaleFactors = New Scale3d(scale * Math.Sign(factors.X), scale * Math.Sign(factors.Y), scale * Math.Sign(factors.Z))
    End Sub

    ''' <summary>
    ''' Mirrors the entity about the line through the two points.
    ''' </summary>
    Public Sub SendCommandMirror(ByVal ent As Entity, ByVal point1 As Point3d, ByVal point2 As Point3d)
        ent.UpgradeOpen()
        ent.TransformBy(Matrix3d.Mirroring(New Line3d(point1, point2)))
    End Sub

    ''' <summary>
    ''' Closes up the callout's text lines: from the top line down, each attribute holding text is
    ''' placed one and a half text heights under the previous one, so empty lines leave no gap.
    ''' </summary>
    Public Sub FitRebarCallout(ByVal callout As AcadBlockReference)
        Dim lines As New List(Of AttributeReference)
        For Each id As ObjectId In callout.BlockReference.AttributeCollection
            lines.Add(CType(callout.Drawing.Transaction.GetObject(id, OpenMode.ForWrite), AttributeReference))
        Next
        If lines.Count = 0 Then Return
        lines.Sort(Function(first, second) second.Position.Y.CompareTo(first.Position.Y))
        Dim y As Double = lines(0).Position.Y
        For Each att As AttributeReference In lines
            If att.TextString.Trim <> "" Then
                att.Position = New Point3d(att.Position.X, y, att.Position.Z)
                y -= att.Height * 1.5
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reloads from the support folder every block definition of the drawing that has a block file
    ''' there, named as the block.
    ''' </summary>
    Public Sub UpdateBlocks()
        Using tr As Transaction = Commons1.NewTrans(Nothing)
            Dim drawing As New AcadDrawing(Commons1.ThisDatabase(), tr)
            Dim names As New List(Of String)
            For Each id As ObjectId In CType(tr.GetObject(drawing.Database.BlockTableId, OpenMode.ForRead), BlockTable)
                names.Add(CType(tr.GetObject(id, OpenMode.ForRead), BlockTableRecord).Name)
            Next
            Dim updated As Integer
            For Each name As String In names
                If IO.File.Exists(ConvertToFullPath(name)) Then
                    drawing.LoadDefinition(ConvertToFullPath(name), True)
                    updated += 1
                End If
            Next
            tr.Commit()
            Commons1.ThisEditor().WriteMessage(vbLf & updated & " block definition(s) updated.")
        End Using
    End Sub

    ''' <summary>
    ''' Shows the table for editing with the note above it; OK saves it to its file.
    ''' </summary>
    Public Sub EditRTable(ByVal table As RTable, ByVal note As String)
        If table Is Nothing Then Return
        Using form As New RTableForm(table, note)
            If ThisApplication.ShowModalDialog(form) = DialogResult.OK Then table.Save()
        End Using
    End Sub
#End Region

End Module
End Namespace
