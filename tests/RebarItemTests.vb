Imports Autodesk.AutoCAD.DatabaseServices
Imports CyriRa
Imports Localization
Imports Toolbox
Imports Xunit

''' <summary>
''' The rebar callout model: callout parsing, the dimension formulas of each bending family, hook and
''' weight look-ups with their unit conversions, matching, and the bar-list calls on a drawing.
''' Bending types, dimension keys and table columns are the hidden names as StringTable gives them.
''' </summary>
Public Class RebarItemTests
    Private Shared ReadOnly Keys As String() = RebarItem.AllDimensionKeys()
    Private Const Letters As String = "abcdefghjkor"

    Public Sub New()
        OpenDrawing()
        md_Commands.MatchOldMarks = False
        ' Every tested type lists every dimension, so that each formula reads all of them.
        Dim types As String() = {28, 33, 34, 35, 40, 41, 42, 43, 45, 46, 48, 49, 50, 51, 52, 56, 63, 64, 67, 69, 70, 71, 74, 75, 76, 77, 79, 80, 81, 82, 89, 90, 91, 93, 96, 97, 98, 99}.Select(Function(n) "S" & n).ToArray
        RebarItem.BendingTable = New RTable("TYPE, " & String.Join(", ", Keys) & vbLf & String.Join(vbLf, types.Select(Function(t) t & String.Concat(Enumerable.Repeat(", x", Keys.Length)))), False)
        RebarItem.ImperialHookTable = Table(Columns("SIZE", 151, 24, 152) & vbLf & "5, 10, 3, 8")
        RebarItem.MetricHookTable = Table(Columns("SIZE", 151, 24, 152) & vbLf & "16, 254, 76.2, 203.2")
        RebarItem.ImperialStirrupTable = Table(Columns("SIZE", 152, 153) & vbLf & "4, 4, 5")
        RebarItem.MetricStirrupTable = Table(Columns("SIZE", 152, 153) & vbLf & "10, 101.6, 127")
        md_Commands.ImperialWeightTable = New RTable("DIA, WEIGHT" & vbLf & "5, 1.043" & vbLf & StringTable.GetString90() & ", 4", False)
        md_Commands.MetricWeightTable = New RTable("DIA, WEIGHT" & vbLf & "16, 1.58", False)
    End Sub

    Private Shared Function Columns(first As String, ParamArray numbers As Integer()) As String
        Return first & String.Concat(numbers.Select(Function(n) ", S" & n))
    End Function

    Private Shared Function Table(text As String) As RTable
        Return New RTable(text, False)
    End Function

    ''' <summary>
    ''' A bar of diameter 16 (metric) built from "b=100, d=200"-style values.
    ''' </summary>
    Private Shared Function Bar(bendingType As String, values As String, Optional diameter As Double = 16, Optional metric As Boolean = True) As RebarItem
        Dim v(11) As Double
        For Each pair As String In values.Split({","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim parts As String() = pair.Split("="c)
            v(Letters.IndexOf(parts(0).Trim)) = Double.Parse(parts(1), Globalization.CultureInfo.InvariantCulture)
        Next
        Return New RebarItem(diameter, bendingType, v(0), v(1), v(2), v(3), v(4), v(5), v(6), v(7), v(8), v(9), v(10), v(11), metric)
    End Function

    <Theory>
    <InlineData(33, "b=100,d=200,f=300,h=300,k=400", "c=500,e=500,o=1400")>
    <InlineData(34, "b=100,d=200,h=300,k=400", "c=500,o=700")>
    <InlineData(35, "d=200,h=300,j=200,k=500", "c=500,e=500,o=1200")>
    <InlineData(89, "r=100", "o=200,b=314.159,h=100")>
    <InlineData(90, "r=100", "o=200,b=628.319")>
    <InlineData(40, "b=30,d=50,r=100", "c=157.080,o=150,h=130")>
    <InlineData(41, "c=100,h=300,k=400", "d=500,o=500")>
    <InlineData(42, "d=50,h=471,k=400,r=100", "b=500,o=150,c=254")>
    <InlineData(91, "c=100,h=300,k=400", "b=500,d=500,o=900")>
    <InlineData(43, "b=10,d=20,e=30,f=40,h=300,k=400", "c=500,o=1720,j=1250")>
    <InlineData(50, "c=100,h=300,k=400", "d=500,o=500")>
    <InlineData(93, "c=100,h=300,k=400", "b=500,d=500,o=900")>
    <InlineData(45, "h=300,k=400", "d=500")>
    <InlineData(46, "b=10,c=100,d=20,e=500,f=30,h=300,k=400", "c=300,o=360")>
    <InlineData(52, "b=10,d=20,h=300,k=400", "c=500,o=430")>
    <InlineData(96, "b=500,c=50,d=100,h=300,k=200", "d=200,o=450")>
    <InlineData(49, "h=300,k=400", "b=500")>
    <InlineData(97, "b=10,d=20,h=300,k=400", "c=500,o=430")>
    <InlineData(71, "d=100,e=200", "b=100,c=200")>
    <InlineData(98, "o=100", "c=314.159")>
    <InlineData(77, "h=300,k=400", "d=500")>
    <InlineData(79, "b=10,d=20,h=300,k=400", "c=500,e=410,f=320")>
    <InlineData(80, "h=300,k=400", "d=500,b=500,c=800")>
    <InlineData(74, "e=50,h=300,j=400,k=400", "d=500,b=500,c=850")>
    <InlineData(69, "c=50,h=60,j=300,k=400,o=100", "o=350,d=500,e=60")>
    <InlineData(81, "h=300,j=70,k=400,o=100", "o=300,c=500,d=70,f=300")>
    <InlineData(99, "h=200,o=100", "b=457.080")>
    <InlineData(63, "h=200,k=50,o=100", "b=307.080")>
    <InlineData(56, "h=300,k=400", "c=500")>
    <InlineData(64, "b=30,d=10,e=20,f=40", "j=30,o=140")>
    <InlineData(82, "f=50,h=500", "j=10")>
    Public Sub EachBendingFamilyDerivesItsDimensions(typeNumber As Integer, given As String, expected As String)
        Dim rebar As RebarItem = Bar("S" & typeNumber, given)
        For Each pair As String In expected.Split(","c)
            Dim parts As String() = pair.Split("="c)
            Assert.Equal(Double.Parse(parts(1), Globalization.CultureInfo.InvariantCulture), rebar.FixedDimensions(Letters.IndexOf(parts(0))), 3)
        Next
    End Sub

    <Fact>
    Public Sub RaisedLegsAreReportedAndZeroRisesAreSafe()
        Assert.Contains(Keys(2), Bar("S46", "c=100,e=500,h=300,k=400").DimensionWarnings)
        Assert.Equal(0, Bar("S82", "h=500").FixedDimensions(Letters.IndexOf("j")))
    End Sub

    <Fact>
    Public Sub ChangingATotalSplitsTheChangeOverItsParts()
        Dim rebar As RebarItem = Bar("S80", "k=100")
        rebar.ApplyFixedDimensions()
        Assert.Equal(200, rebar.Dimension(Keys(2)))
        rebar.Dimension(Keys(2)) = 260
        rebar.ChangeFrom(Keys(2))
        Assert.Equal(130, rebar.Dimension(Keys(9)))
        rebar.Dimension(Keys(9)) = 150
        rebar.ChangeFrom(Keys(9))
        Assert.Equal(300, rebar.Dimension(Keys(2)))
    End Sub

    <Fact>
    Public Sub StandardHooksComeFromTheTablesInDrawingUnits()
        Dim a, g, j As Double
        Dim err As Boolean
        a = 1 : RebarItem.pGetStandard180Hook(a, g, j, 5, "S33", False, err)
        Assert.Equal({10.0, 0, 3}, {a, g, j})
        g = 1 : RebarItem.pGetStandard180Hook(a, g, j, 16, "S33", True, err)
        Assert.Equal({10.0, 10}, {a, g})
        Assert.Equal(3, j, 6)
        j = 7 : RebarItem.pGetStandard180Hook(a, g, j, 5, "S43", False, err)
        Assert.Equal(7.0, j)
        RebarItem.pGetStandard90Hook(a, g, 5, False, err)
        Assert.Equal({8.0, 8}, {a, g})
        RebarItem.pGetStandard90HookForStirrup(a, g, 10, True, err)
        Assert.Equal({4.0, 4}, {a, g})
        Dim h As Double
        RebarItem.pGetStandard135HookForStirrup(a, g, h, 4, False, err)
        Assert.Equal({5.0, 5}, {a, g})
        Assert.False(err)
        ' A metric drawing converts imperial table values, and a missing size zeroes the end.
        Commons.Settings_Imperial = False
        RebarItem.pGetStandard180Hook(a, g, j, 5, "S33", False, err)
        Assert.Equal({254.0, 254, 76.2}, {a, g, j})
        RebarItem.pGetStandard90Hook(a, g, 7, False, err)
        Assert.Equal({0.0, 0}, {a, g})
        Assert.True(err)
    End Sub

    <Fact>
    Public Sub WeightFollowsTheBarsUnitsAndFallsBackToTheScaledRow()
        Assert.Equal(1.043, Bar("S28", "b=100", 5, False).Weight, 3)
        Assert.Equal(1.58 / 1.4881627296587925, Bar("S28", "b=100", 16, True).Weight, 6)
        Dim output As String = Capture(Sub() Assert.Equal(4 / 100 * 36, Bar("S28", "b=100", 6, False).Weight, 6))
        Assert.Contains(StringTable.GetString149() & "6", output)
        Commons.Settings_Imperial = False
        Assert.Equal(1.043 * 1.4881627296587925, Bar("S28", "b=100", 5, False).Weight, 6)
        md_Commands.ImperialWeightTable = Nothing
        Assert.Equal(0.0, Bar("S28", "b=100", 5, False).Weight)
    End Sub

    <Fact>
    Public Sub MatchingUsesTheUnitTolerancesAndOldMarks()
        Assert.True(Bar("S28", "b=100").matches(Bar("S28", "b=100.05")))
        Assert.False(Bar("S28", "b=100").matches(Bar("S28", "b=100.5")))
        Assert.False(Bar("S28", "b=100").matches(Bar("S28", "b=100", 12)))
        Assert.True(Bar("S33", "b=100,k=400").matches(Bar("S33", "b=100.05,k=400")))
        Assert.False(Bar("S33", "b=100,k=400").matches(Bar("S33", "b=100,k=400.5")))
        Assert.False(Bar("S33", "b=100,k=400").matches(Bar("S33", "b=100,d=300")))
        Commons.Settings_Imperial = False
        Assert.True(Bar("S28", "b=100").matches(Bar("S28", "b=101.5")))
        Dim other As RebarItem = Bar("S28", "b=100")
        other.oldMark = "7"
        md_Commands.MatchOldMarks = True
        Assert.False(Bar("S28", "b=100").matches(other))
    End Sub

    <Fact>
    Public Sub ParseCalloutReadsCountSymbolAndSize()
        Dim text As String = "2#5"
        Dim dia, length As Double
        Dim count As Integer
        Dim mark As String = Nothing
        Dim metric As Boolean
        RebarItem.ParseCallout(text, dia, count, mark, length, metric)
        Assert.Equal({5.0, 2}, {dia, count})
        Assert.Equal("#5", mark)
        Assert.False(metric)
        text = "N16X3000"
        RebarItem.ParseCallout(text, dia, count, mark, length, metric)
        Assert.Equal({16.0, 1}, {dia, count})
        Assert.True(metric)
        text = "no callout"
        RebarItem.ParseCallout(text, dia, count, mark, length, metric)
        Assert.Equal({0.0, 0, 0}, {dia, count, length})
    End Sub

    <Fact>
    Public Sub RealDiametersOfImperialBarNumbers()
        Assert.Equal(0.625, Bar("S28", "b=1", 5, False).DiameterReal)
        Assert.Equal(12 / 18 * 2.257, Bar("S28", "b=1", 12, False).DiameterReal, 6)
        Assert.Equal(16.0, Bar("S28", "b=1", 16, True).DiameterReal)
    End Sub

    <Fact>
    Public Sub BarListCallsReadAndRewriteTheCalloutBlock()
        Dim db As Database = OpenDrawing(
            "BLOCK|CALLOUT",
            "ATTDEF|S154|1|0,0|2.5", "ATTDEF|S155||0,-4|2.5", "ATTDEF|S156||0,-8|2.5", "ATTDEF|S157||0,-12|2.5", "ATTDEF|S158||0,-16|2.5",
            "ENDBLOCK",
            "INSERT|20|0|256|CALLOUT|0,0|1|0",
            "ATTRIB|21|S154|2", "ATTRIB|22|S155|", "ATTRIB|23|S156|list a", "ATTRIB|24|S157|", "ATTRIB|25|S158|3#5")
        Dim fit As New List(Of ObjectId)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim drawing As New JTBW_AutoCAD.AcadDrawing(db, tr)
            Dim callout As New JTBW_AutoCAD.AcadBlockReference(tr.GetObject(db.GetObjectId(False, New Handle(&H20), 0), OpenMode.ForRead), drawing)
            Dim rebars As List(Of RebarItem) = RebarItem.GenRebars(callout, drawing)
            Assert.Single(rebars)
            Assert.Equal({6.0, 5}, {rebars(0).count, rebars(0).diameter})
            Assert.StartsWith("LIST A", rebars(0).BarListName)
            rebars(0).mark = "12"
            rebars(0).UpdateValuesToAttributes(tr, drawing, fit)
            tr.Commit()
        End Using
        Dim texts As Dictionary(Of String, String) = Attributes(db, "20")
        Assert.StartsWith("3#5" & StringTable.GetString29(), texts("S158"))
        Assert.EndsWith("12", texts("S157"))
        Assert.Single(fit)
    End Sub
End Class
