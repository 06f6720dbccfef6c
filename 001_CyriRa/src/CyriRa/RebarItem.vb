' Models one rebar entry from an AutoCAD drawing. GenRebars reads a block reference's attributes
' and builds one RebarItem for each callout attribute that carries a rebar symbol. The callout
' constructor takes the diameter, count, mark tag and length from the callout text, and the
' dimension list from the bending attribute. ValidateDimensions then fills hook lengths from
' shared lookup tables, derives dependent dimensions for the bending type, records which dimension
' is the sum of which others, and builds a formula note that is cached per bending type.
' ChangeFrom keeps those sums consistent after grip edits, and UpdateValuesToAttributes writes
' mark, callout and bending text back through a transaction.
Option Explicit On

Imports Autodesk.AutoCAD.DatabaseServices
Imports Localization
Imports Toolbox

Namespace CyriRa
    Public Class RebarItem

#Region "Public Fields"
        ''' <summary>
        ''' Sequence number copied from the shared Index counter by the callout constructor. The
        ''' dimension constructor never sets it, so it stays 0 there.
        ''' </summary>
        Public ItemId As Integer
        ''' <summary>
        ''' Shared across every instance and never reset in this class, so ItemId values keep rising
        ''' for as long as the process runs.
        ''' </summary>
        Public Shared Index As Integer = 0
        Public dwgName As String
        ''' <summary>
        ''' Handle of the callout attribute this item came from. UpdateValuesToAttributes resolves
        ''' it again to rewrite the diameter and mark tag.
        ''' </summary>
        Public attID As Handle
        ''' <summary>
        ''' Handle of the block's mark attribute. A handle whose Value is 0 makes
        ''' UpdateValuesToAttributes skip the mark write.
        ''' </summary>
        Public markID As Handle
        ''' <summary>
        ''' Handle of the bending attribute, shared by every item that GenRebars builds from the
        ''' same block reference.
        ''' </summary>
        Public bendingID As Handle
        ''' <summary>
        ''' Set only through the callout constructor, which stores it upper-cased.
        ''' </summary>
        Dim mBarListName As String = StringTable.GetString15()
        ''' <summary>
        ''' Total length. The callout gives the first value, ValidateDimensions recalculates it
        ''' whenever bending text is present, and ApplyFixedDimensions sets it again.
        ''' </summary>
        Public tlength As Double
        ''' <summary>
        ''' Parsed piece count, already multiplied by multiplier in the callout constructor.
        ''' </summary>
        Public count As Integer
        Public counttotal As Integer
        Public countlocal As Integer
        ''' <summary>
        ''' Chooses the metric or imperial symbol, hook table, stirrup table and weight table, and
        ''' decides whether DiameterReal maps the size number.
        ''' </summary>
        Public diameterInMetric As Boolean
        Public diameter As Double
        ''' <summary>
        ''' GetString28 is the straight type. It gets no hooks or derived dimensions, and
        ''' BendingText writes nothing for it.
        ''' </summary>
        Public bendingtype As String = StringTable.GetString28()
        Public mark As String = StringTable.GetString15()
        ''' <summary>
        ''' Filled by GenRebars only when md_Commands.MatchOldMarks is set. matches compares it
        ''' under the same flag.
        ''' </summary>
        Public oldMark As String = StringTable.GetString15()
        ''' <summary>
        ''' Mark tag portion returned by ParseCallout. UpdateValuesToAttributes searches for it in
        ''' the upper-cased callout text and replaces it.
        ''' </summary>
        Public oldDiaMarkTag As String = StringTable.GetString15()
        ''' <summary>
        ''' Factor read from the multiplier attribute. Count is multiplied by it once, in the
        ''' constructor.
        ''' </summary>
        Public multiplier As Integer = 1
        ''' <summary>
        ''' Ordered key/value dimension list. The Dimension property is the only access path that
        ''' upper-cases keys and drops zero values.
        ''' </summary>
        Public bendings As List(Of KeyValuePair(Of String, Double))
        ''' <summary>
        ''' Built or fetched from FormulaCache by ValidateDimensions.
        ''' </summary>
        Public FormulaNote As String
        ''' <summary>
        ''' True when ValidateDimensions found the note in FormulaCache. Every note-building step
        ''' checks it and skips its append when it is set.
        ''' </summary>
        Dim hasCachedFormula As Boolean = False
        ''' <summary>
        ''' ByRef error flag of the hook lookups. Each lookup resets it first, so after
        ''' ValidateDimensions it reflects only the last lookup made.
        ''' </summary>
        Public hooknotfound As Boolean

        ''' <summary>
        ''' Loaded once, on first use, by CheckBendingAvailableDim. It is then shared by all
        ''' instances.
        ''' </summary>
        Friend Shared BendingTable As RTable
        ''' <summary>
        ''' Hook and stirrup tables are passed to md_Commands.LoadTable on every hook lookup through
        ''' LoadHookTables and LoadStirrupTables.
        ''' </summary>
        Friend Shared ImperialHookTable As RTable
        Friend Shared MetricHookTable As RTable
        Friend Shared ImperialStirrupTable As RTable
        Friend Shared MetricStirrupTable As RTable

#End Region

#Region "Dimension Reader Dictionary"
        ''' <summary>
        ''' Holds one formula note per bending type string for the whole process. Only the first
        ''' item of each type builds the text, and every later item copies it.
        ''' </summary>
        Shared FormulaCache As Dictionary(Of String, String) = New Dictionary(Of String, String)

#End Region


#Region "Properties"
        '- OBJECT -
        '- Set when file is found with Rebar Item(Sub -GenListFromAttReference-) -
        '- ID of Attribute entity is stored (attID) -


        'Calculated parameters
        Public ReadOnly Property BarListName(Optional withUnit As Boolean = False) As String
            Get
                ' IIf evaluates both branches. GetString14 is appended only when a unit is
                ' requested and My.Settings.Imperial is off.
                Return mBarListName + IIf(withUnit And Not My.Settings.Imperial, StringTable.GetString14(), StringTable.GetString15())
            End Get
        End Property
        Public Function DiameterReal() As Double
            ' A metric diameter is returned unchanged. An imperial one is treated as a size number
            ' and looked up in the fixed table below.
            If diameterInMetric Then
                Return diameter
            Else
                Select Case (diameter)
                    Case 3
                        Return 0.375
                    Case 4
                        Return 0.5
                    Case 5
                        Return 0.625
                    Case 6
                        Return 0.75
                    Case 7
                        Return 0.875
                    Case 8
                        Return 1
                    Case 9
                        Return 1.128
                    Case 10
                        Return 1.27
                    Case 11
                        Return 1.41
                    Case 14
                        Return 1.693
                    Case 18
                        Return 2.257
                    Case Else
                        ' Sizes outside the table scale linearly from size 18, e.g. 12 gives 12 /
                        ' 18 × 2.257 ≈ 1.505.
                        Return (diameter / 18) * 2.257
                End Select
            End If
        End Function
        ''' <summary>
        ''' Fixed order of the twelve dimension keys, matching the locals a, b, c, d, e, f, g, h, j,
        ''' k, o, r by position. The constructor, FixedDimensions, ApplyFixedDimensions and the
        ''' warning loop all rely on this order.
        ''' </summary>
        Public Shared Function AllDimensionKeys() As String()
            Return {StringTable.GetString16(), StringTable.GetString17(), StringTable.GetString18(), StringTable.GetString19(),
                    StringTable.GetString20(), StringTable.GetString21(), StringTable.GetString22(), StringTable.GetString23(),
                    StringTable.GetString24(), StringTable.GetString25(), StringTable.GetString26(), StringTable.GetString27()}
        End Function

        'Rebar properties Declaration
        Sub New(dia As Double, btype As String, a As Double, b As Double, c As Double, d As Double, e As Double,
                f As Double, g As Double, h As Double, j As Double, k As Double, o As Double, r As Double, diaismetric As Boolean)
            'Rebar properties assignment
            diameter = dia
            ' Builds an item straight from numeric dimensions. It does not parse a callout or
            ' number ItemId, and bendings starts empty.
            diameterInMetric = diaismetric
            bendingtype = btype
            bendings = New List(Of KeyValuePair(Of String, Double))
            Dim i As Integer = 0
            Dim val As Double
            ' Pairs each argument with the key at the same position and keeps only positive
            ' values. For example, b = 300 with all others 0 gives one entry, GetString17 = 300.
            For Each diaKey As String In AllDimensionKeys()
                val = {a, b, c, d, e, f, g, h, j, k, o, r}(i)
                If val > 0 Then
                    Dim pair As KeyValuePair(Of String, Double) = New KeyValuePair(Of String, Double)(diaKey, val)
                    bendings.Add(pair)
                End If
                i += 1
            Next

            ' Runs at once so that tlength, FixedDimensions and the key lists match the new
            ' dimensions.
            ValidateDimensions()
        End Sub

        ''' <summary>
        ''' Straight bars carry their formatted total length in the tag. Every other type carries
        ''' the mark instead, joined by GetString30.
        ''' </summary>
        Public Function Dia_Mark_Tag()
            Dim rSymbol As String
            ' The symbol follows the bar's own unit flag, not the drawing setting.
            If diameterInMetric Then rSymbol = My.Settings.RebarSymbolM Else rSymbol = My.Settings.RebarSymbolI
            If bendingtype = StringTable.GetString28() Then Return (rSymbol & diameter.ToString) & StringTable.GetString29() & Commons.Length2Text(tlength, True, True, 1)
            Return (rSymbol & diameter.ToString) & StringTable.GetString30() & mark
        End Function

#End Region

        ''' <summary>
        ''' Total dimension key for grip linking. ValidateDimensions resets it to GetString15 on
        ''' every run, and a value of GetString15 means no link.
        ''' </summary>
        Friend PrimaryDimKey As String = StringTable.GetString15()
        ''' <summary>
        ''' Part keys whose sum equals PrimaryDimKey. A key that appears twice counts twice in that
        ''' sum.
        ''' </summary>
        Friend PrimaryKeys As New List(Of String)
        Friend SecondaryDimKey As String = StringTable.GetString15()
        Friend SecondaryKeys As New List(Of String)
        ''' <summary>
        ''' Values a through r as computed by the last ValidateDimensions, in AllDimensionKeys
        ''' order. Nothing is written back until ApplyFixedDimensions runs.
        ''' </summary>
        Friend FixedDimensions As Double()
        ''' <summary>
        ''' Only ever appended to in this class, so warnings from successive validations pile up.
        ''' </summary>
        Friend DimensionWarnings As String

#Region "Grip Functions"
        '- KEY OBJECT FOR GRIPPING -
        Sub ChangeFrom(DimKey As String)
            ' Runs both link groups. A key that is neither a total nor a part in a group leaves
            ' that group untouched.
            AdjustLinkedDimensions(DimKey, PrimaryDimKey, PrimaryKeys)
            AdjustLinkedDimensions(DimKey, SecondaryDimKey, SecondaryKeys)
        End Sub

        '- Change Length of mentioned dimension -
        Private Sub AdjustLinkedDimensions(dimKey As String, totalKey As String, partKeys As List(Of String))
            ' Matches how Dimension stores keys, so lower-case grip keys still compare equal.
            dimKey = dimKey.ToUpper
            ' When the edited key is the total, the parts absorb the difference. When it is a
            ' part, the total is rebuilt from the parts.
            If totalKey = dimKey Then
                Dim total As Double = Me.Dimension(dimKey)
                Dim partsSum As Double = 0

                For Each partKey As String In partKeys
                    partsSum += Me.Dimension(partKey)
                Next

                ' Example: total 100 with parts X = 40 and Y = 25 listed as X, Y, Y gives a sum of
                ' 90 and a difference of 10.
                Dim difference As Double = total - partsSum

                ' Parts are tried in sorted order, and only the first one that stays positive is
                ' changed. For a key listed n times, adding difference / n once moves the sum by
                ' exactly the difference.
                For Each partKey As String In partKeys
                    Dim occurrences As Integer = 0

                    For Each otherKey As String In partKeys
                        If otherKey = partKey Then occurrences += 1
                    Next

                    ' In the example, X appears once and becomes 50, so the sum is 100. With a
                    ' difference of -50, X would reach -10 and be skipped, and Y would reach 0 and
                    ' be skipped too, so nothing changes.
                    Dim newValue As Double = Me.Dimension(partKey) + (difference / occurrences)

                    If newValue > 0 Then
                        Me.Dimension(partKey) = Me.Dimension(partKey) + (difference / occurrences)
                        Exit Sub
                    End If
                Next
            Else
                ' Only a key that belongs to this group triggers a new total. Duplicated part keys
                ' are summed once per listing.
                If partKeys.Contains(dimKey) Then
                    Dim sum As Double = 0

                    For Each partKey As String In partKeys
                        sum += Me.Dimension(partKey)
                    Next

                    ' Goes through the Dimension setter, so a sum of 0 removes the total's entry.
                    Me.Dimension(totalKey) = sum
                End If
            End If
        End Sub

#End Region

#Region "Validate Dimensions"

        'Note: this method validate the dimensions, and builds the formula string

        'Function to validate Dimensions After There is a change to the rebar
        Dim dimensionsValidated As Boolean
        ''' <summary>
        ''' Recomputes everything derived from the current dimensions, in this order: formula note
        ''' source, tlength from the stored values, reset link keys, read the available dimensions,
        ''' set hook flags, apply hook lengths, apply type-specific geometry, sort and describe the
        ''' links, snapshot into FixedDimensions, then compare against the stored values. The stored
        ''' bendings list is not changed here.
        ''' </summary>
        Public Function ValidateDimensions() As Boolean
            '-- Define Variables ( generic ) --
            Dim a, b, c, d, e, f, g, h, j, k, o, r As Double
            Dim angle As Double
            Dim temp1, temp2 As Double
            Dim legC, legE, legD As Double
            Dim valueText, dimKey As String

            '-- Define Variables ( specific ) --
            Dim hook180, hook90, hook135 As Boolean
            Dim keyIndex As Integer


            ' The cache key is the bending type string, so two items of the same type share one
            ' note even if their dimensions differ.
            hasCachedFormula = FormulaCache.ContainsKey(Me.bendingtype)
            If hasCachedFormula Then
                FormulaNote = FormulaCache(Me.bendingtype)
            Else
                FormulaNote = StringTable.GetString31()
            End If

            ' Argument order follows CalculateTotalLength's signature. The keys at positions 8 to
            ' 11 are passed as j, h, o, k so that each value lands on the matching letter. The
            ' note is appended only when this type has no cached note yet.
            Me.tlength = CalculateTotalLength(Me.Dimension(StringTable.GetString16()), Me.Dimension(StringTable.GetString17()), Me.Dimension(StringTable.GetString18()), Me.Dimension(StringTable.GetString19()),
                            Me.Dimension(StringTable.GetString20()), Me.Dimension(StringTable.GetString21()), Me.Dimension(StringTable.GetString22()), Me.Dimension(StringTable.GetString24()),
                            Me.Dimension(StringTable.GetString23()), Me.Dimension(StringTable.GetString26()), Me.Dimension(StringTable.GetString25()), Not hasCachedFormula)

            ' Cleared on every run, because a changed bending type must not keep the old type's
            ' links.
            PrimaryDimKey = StringTable.GetString15()
            SecondaryDimKey = StringTable.GetString15()

            PrimaryKeys.Clear()
            SecondaryKeys.Clear()

            ' A dimension counts only when the bending table lists a cell for it under this type.
            ' Any other dimension stays 0 here even if it is stored.
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString16()) Then a = Me.Dimension(StringTable.GetString16())
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString17()) Then b = Me.Dimension(StringTable.GetString17())
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString18()) Then c = Me.Dimension(StringTable.GetString18())
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString19()) Then d = Me.Dimension(StringTable.GetString19())
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString20()) Then e = Me.Dimension(StringTable.GetString20())
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString21()) Then f = Me.Dimension(StringTable.GetString21())
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString22()) Then g = Me.Dimension(StringTable.GetString22())
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString23()) Then h = Me.Dimension(StringTable.GetString23())
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString24()) Then j = Me.Dimension(StringTable.GetString24())
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString25()) Then k = Me.Dimension(StringTable.GetString25())
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString26()) Then o = Me.Dimension(StringTable.GetString26())
            If CyriRa.RebarItem.CheckBendingAvailableDim(bendingtype, StringTable.GetString27()) Then r = Me.Dimension(StringTable.GetString27())

            ' Read once. IsStirrup is the negation of IsReinfBar, so exactly one of these two
            ' flags is true.
            Dim reinfBar As Boolean = IsReinfBar
            Dim stirrup As Boolean = IsStirrup

            '-- Determine if  Hooks ( Reinforcement Type Bending ) / Angles ( Stirrup Type Bending ) are in there --
            Select Case bendingtype
                ' Straight bars set no flags, so no hook text or hook lookup follows for them.
                Case StringTable.GetString28()
                Case StringTable.GetString32(), StringTable.GetString33(), StringTable.GetString34(), StringTable.GetString35()
                    hook180 = True
                Case StringTable.GetString36(), StringTable.GetString37(), StringTable.GetString38(), StringTable.GetString39()
                    hook90 = True
                Case StringTable.GetString40(), StringTable.GetString41(), StringTable.GetString42(), StringTable.GetString43(), StringTable.GetString44(),
                     StringTable.GetString45(), StringTable.GetString46(), StringTable.GetString47(), StringTable.GetString48(), StringTable.GetString49()
                    hook180 = True
                Case StringTable.GetString50(), StringTable.GetString51(), StringTable.GetString52()
                    hook90 = True
                Case StringTable.GetString53(), StringTable.GetString54(), StringTable.GetString55(), StringTable.GetString56()
                    hook135 = True
                Case StringTable.GetString57(), StringTable.GetString58(), StringTable.GetString59()
                    hook180 = True
                Case StringTable.GetString60(), StringTable.GetString61(), StringTable.GetString62(), StringTable.GetString63(), StringTable.GetString64(), StringTable.GetString65()
                    hook90 = True
                Case StringTable.GetString66()
                    hook180 = True
                    hook90 = True
                Case StringTable.GetString67(), StringTable.GetString68(), StringTable.GetString69(), StringTable.GetString70()
                    hook90 = True
                    hook135 = True
                Case StringTable.GetString71(), StringTable.GetString72(), StringTable.GetString73(), StringTable.GetString74()
                    hook135 = True
                Case StringTable.GetString75(), StringTable.GetString76(), StringTable.GetString77(), StringTable.GetString78(),
                     StringTable.GetString79(), StringTable.GetString80(), StringTable.GetString81()
                    hook90 = True
                Case StringTable.GetString82()
                    hook90 = True
            End Select

            '-- Create Note String --
            If Not hasCachedFormula Then
                If hook135 Or hook180 Or hook90 Then Me.FormulaNote += StringTable.GetString83()
                If hook90 Then Me.FormulaNote += StringTable.GetString84()
                If hook180 Then Me.FormulaNote += StringTable.GetString85()
                If hook135 Then Me.FormulaNote += StringTable.GetString86()
                If hook135 Or hook180 Or hook90 Then Me.FormulaNote += StringTable.GetString87()
            End If

            ' Hook lookups replace only the a, g (and for 180, j) values that are already
            ' positive. A zero dimension stays 0, so it never receives a hook.
            If reinfBar Then
                If hook180 Then
                    pGetStandard180Hook(a, g, j, Me.diameter, Me.bendingtype, Me.diameterInMetric, Me.hooknotfound)
                ElseIf hook90 Then
                    pGetStandard90Hook(a, g, Me.diameter, Me.diameterInMetric, Me.hooknotfound)
                End If
            Else
                If stirrup Then
                    ' A temporary zero passed as the other end makes each lookup fill only one
                    ' end. Here a takes the 180 value and g takes the stirrup 90 value.
                    If hook90 And hook180 Then
                        temp1 = 0
                        pGetStandard180Hook(a, temp1, j, Me.diameter, Me.bendingtype, Me.diameterInMetric, Me.hooknotfound)
                        temp1 = 0
                        pGetStandard90HookForStirrup(temp1, g, Me.diameter, Me.diameterInMetric, Me.hooknotfound)
                    ElseIf hook90 And hook135 Then
                        temp1 = 0
                        pGetStandard90HookForStirrup(a, temp1, Me.diameter, Me.diameterInMetric, Me.hooknotfound)
                        temp1 = 0
                        temp2 = 0
                        pGetStandard135HookForStirrup(temp1, g, temp2, Me.diameter, Me.diameterInMetric, Me.hooknotfound)
                    ElseIf hook180 Then
                        pGetStandard180Hook(a, g, j, Me.diameter, Me.bendingtype, Me.diameterInMetric, Me.hooknotfound)
                    ElseIf hook90 Then
                        pGetStandard90HookForStirrup(a, g, Me.diameter, Me.diameterInMetric, Me.hooknotfound)
                    ElseIf hook135 Then
                        pGetStandard135HookForStirrup(a, g, h, Me.diameter, Me.diameterInMetric, Me.hooknotfound)
                    End If
                End If
            End If
            ' Closes the hook part of the note before any type-specific formulas are added.
            If Not hasCachedFormula Then Me.FormulaNote += StringTable.GetString88()

            '-- Assign Dimensions According to Bending Type --
            Select Case bendingtype
                ' These types have no derived dimensions or links. They fall through with the
                ' values read from the table.
                Case StringTable.GetString28(), StringTable.GetString32(), StringTable.GetString36(),
                     StringTable.GetString92(), StringTable.GetString44(), StringTable.GetString94()
                ' Hypotenuse(x, y, result) sets result to √(x² + y²). For example, k = 30 and h =
                ' 40 give c = 50, and e copies c.
                Case StringTable.GetString33(), StringTable.GetString37()
                    Hypotenuse(k, h, c)
                    e = c
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString100()
                        Me.FormulaNote += StringTable.GetString101()
                    End If
                    ' The part list contains GetString25 twice because k enters o twice. That
                    ' keeps AdjustLinkedDimensions consistent with o = b + k + d + k + f.
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString17())
                    PrimaryKeys.Add(StringTable.GetString19())
                    PrimaryKeys.Add(StringTable.GetString21())
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString25())
                    o = b + k + d + k + f
                Case StringTable.GetString34(), StringTable.GetString38()
                    Hypotenuse(k, h, c)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString100()
                    End If
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString17())
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString19())
                    o = b + k + d
                Case StringTable.GetString35()
                    ' Half of j is taken off the horizontal leg before the slope is computed. For
                    ' example, k = 100 and j = 40 give a leg of 80.
                    Hypotenuse(k - j / 2, h, c)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString102()
                        Me.FormulaNote += StringTable.GetString101()
                    End If
                    e = c
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString19())
                    o = k + k + d

                    '- Bends Symbols for Stirrups -
                Case StringTable.GetString89()
                    ' Either r or o drives the other. With r = 100: o = 200, the angle is asin(1)
                    ' = π/2, b = π·100 ≈ 314.16 and h = 100. If both are 0 the division gives NaN.
                    If r > 0 Then
                        o = r + r
                    Else
                        r = o / 2
                    End If
                    angle = Math.Asin(o / 2 / r)
                    b = angle * r * 2
                    h = r - r * Math.Cos(angle)
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString27())
                    PrimaryKeys.Add(StringTable.GetString27())
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString103()
                        Me.FormulaNote += StringTable.GetString104()
                        Me.FormulaNote += StringTable.GetString105()
                    End If
                ' o = 2r and b = πo. For example, r = 50 gives o = 100 and b ≈ 314.16.
                Case StringTable.GetString90()
                    o = 2 * r
                    b = o * Math.PI
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString27())
                    PrimaryKeys.Add(StringTable.GetString27())
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString106()
                    End If
                ' Two links are set: o = d + r as the primary link and h = b + r as the secondary
                ' one. c is a quarter circle of radius r.
                Case StringTable.GetString40()
                    c = r * Math.PI / 2
                    o = r + d
                    h = r + b
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString107()
                    End If
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString19())
                    PrimaryKeys.Add(StringTable.GetString27())
                    SecondaryDimKey = StringTable.GetString23()
                    SecondaryKeys.Add(StringTable.GetString17())
                    SecondaryKeys.Add(StringTable.GetString27())
                Case StringTable.GetString41()
                    Hypotenuse(h, k, d)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString108()
                    End If
                    o = c + k
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString18())
                Case StringTable.GetString42()
                    ' b spans k against h less 1.71·r, and c is fixed at 2.54·r. o = d + r is
                    ' linked to its two parts.
                    Hypotenuse(k, h - 1.71 * r, b)
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString19())
                    PrimaryKeys.Add(StringTable.GetString27())
                    o = d + r
                    c = r * 2.54

                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString109()
                        Me.FormulaNote += StringTable.GetString110()
                        Me.FormulaNote += StringTable.GetString111()
                    End If
                Case StringTable.GetString91()
                    o = k + c + k
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString18())
                    PrimaryKeys.Add(StringTable.GetString25())
                    Hypotenuse(h, k, b)
                    d = b
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString112()
                        Me.FormulaNote += StringTable.GetString113()
                    End If
                Case StringTable.GetString43()
                    Hypotenuse(h, k, c)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString114()
                    End If
                    ' o counts d twice and k four times. The part list repeats GetString19 twice
                    ' and GetString25 four times to match.
                    o = b + d + e + f + d + 4 * k
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString17())
                    PrimaryKeys.Add(StringTable.GetString19())
                    PrimaryKeys.Add(StringTable.GetString20())
                    PrimaryKeys.Add(StringTable.GetString21())
                    PrimaryKeys.Add(StringTable.GetString19())
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString25())


                    ' A secondary link, j = 3k + d + e. The secondary list repeats GetString25
                    ' three times for the same reason.
                    j = k * 3 + d + e
                    SecondaryDimKey = StringTable.GetString24()
                    SecondaryKeys.Add(StringTable.GetString25())
                    SecondaryKeys.Add(StringTable.GetString25())
                    SecondaryKeys.Add(StringTable.GetString25())
                    SecondaryKeys.Add(StringTable.GetString19())
                    SecondaryKeys.Add(StringTable.GetString20())
                Case StringTable.GetString50()
                    o = c + k
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString18())
                    PrimaryKeys.Add(StringTable.GetString25())
                    Hypotenuse(h, k, d)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString108()
                    End If
                Case StringTable.GetString93()
                    Hypotenuse(h, k, b)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString112()
                        Me.FormulaNote += StringTable.GetString113()
                    End If
                    d = b
                    o = k + c + k
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString18())
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString25())
                Case StringTable.GetString45()
                    Hypotenuse(h, k, d)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString108()
                    End If
                ' c and e are raised to at least h and k, so the square roots never see a
                ' negative. For example, c = 50 and h = 30 give legC = 40.
                Case StringTable.GetString46(), StringTable.GetString51()
                    If c < h Then c = h
                    If e < k Then e = k
                    ' Only the projected legs enter o. These types set no link keys.
                    legC = Math.Sqrt(c * c - h * h)
                    legE = Math.Sqrt(e * e - k * k)
                    o = b + legC + d + legE + f
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString115()
                        Me.FormulaNote += StringTable.GetString116()
                        Me.FormulaNote += StringTable.GetString117()
                    End If
                Case StringTable.GetString95()
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString118()
                    End If
                Case StringTable.GetString52(), StringTable.GetString48()
                    Hypotenuse(h, k, c)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString114()
                    End If
                    o = b + k + d
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString17())
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString19())
                Case StringTable.GetString96()
                    ' The same floor as above, applied to b and d before their legs are projected.
                    If b < h Then b = h
                    If d < k Then d = k
                    Dim legB As Double = Math.Sqrt(b * b - h * h)
                    legD = Math.Sqrt(d * d - k * k)
                    o = legB + c + legD
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString119()
                        Me.FormulaNote += StringTable.GetString120()
                        Me.FormulaNote += StringTable.GetString121()
                    End If
                Case StringTable.GetString49()
                    Hypotenuse(h, k, b)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString112()
                    End If
                Case StringTable.GetString97()
                    o = b + d + k
                    Hypotenuse(h, k, c)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString114()
                    End If
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString17())
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString19())
                ' Links each equal pair: b follows d, and c follows e.
                Case StringTable.GetString71(), StringTable.GetString75(), StringTable.GetString76(), StringTable.GetString70()
                    b = d
                    c = e
                    PrimaryDimKey = StringTable.GetString17()
                    PrimaryKeys.Add(StringTable.GetString19())
                    SecondaryDimKey = StringTable.GetString18()
                    SecondaryKeys.Add(StringTable.GetString20())
                Case StringTable.GetString98()
                    c = o * Math.PI
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString122()
                    End If
                Case StringTable.GetString77(), StringTable.GetString67()
                    Hypotenuse(k, h, d)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString108()
                    End If
                Case StringTable.GetString79()
                    Hypotenuse(k, h, c)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString114()
                    End If
                    e = b + k
                    f = d + h
                    PrimaryDimKey = StringTable.GetString20()
                    PrimaryKeys.Add(StringTable.GetString17())
                    PrimaryKeys.Add(StringTable.GetString25())
                    SecondaryDimKey = StringTable.GetString21()
                    SecondaryKeys.Add(StringTable.GetString19())
                    SecondaryKeys.Add(StringTable.GetString23())
                Case StringTable.GetString80()
                    Hypotenuse(k, h, d)
                    b = d
                    c = 2 * k
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString108()
                        Me.FormulaNote += StringTable.GetString123()
                    End If
                    PrimaryDimKey = StringTable.GetString18()
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString25())
                Case StringTable.GetString74()
                    Hypotenuse(k, h, d)
                    Hypotenuse(j, h, b)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString108()
                        Me.FormulaNote += StringTable.GetString124()
                    End If
                    c = k + j + e
                    PrimaryDimKey = StringTable.GetString18()
                    PrimaryKeys.Add(StringTable.GetString25())
                    PrimaryKeys.Add(StringTable.GetString24())
                    PrimaryKeys.Add(StringTable.GetString20())
                Case StringTable.GetString69()
                    ' o is kept at no less than c + j, so the slope leg o − c − j is never
                    ' negative.
                    If o < c + j Then o = c + j
                    Hypotenuse(k, j, d)
                    Hypotenuse(o - c - j, h, e)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString125()
                        Me.FormulaNote += StringTable.GetString126()
                        Me.FormulaNote += StringTable.GetString127()
                    End If
                Case StringTable.GetString81()
                    ' o is kept at no less than h before d spans j against o − h. f then mirrors o
                    ' as its single linked part.
                    If o < h Then o = h
                    Hypotenuse(h, k, c)
                    Hypotenuse(j, o - h, d)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString114()
                        Me.FormulaNote += StringTable.GetString128()
                    End If
                    f = o
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString21())
                Case StringTable.GetString99()
                    ' b = πo/2 + 2h − o. For example, o = 100 and h = 50 give about 157.08 + 100 −
                    ' 100 ≈ 157.08.
                    b = o / 2 * Math.PI + h + h - o
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString129()
                    End If
                Case StringTable.GetString63()
                    ' The same as the case above, with one h replaced by k.
                    b = o / 2 * Math.PI + h + k - o
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString130()
                    End If
                Case StringTable.GetString56()
                    Hypotenuse(k, h, c)
                    If Not hasCachedFormula Then
                        Me.FormulaNote += StringTable.GetString114()
                    End If
                Case StringTable.GetString64()
                    ' j = d + e is a secondary link, and o = 3d + 2e + b + f. The primary list
                    ' repeats GetString19 three times and GetString20 twice to match.
                    j = d + e
                    o = 3 * d + 2 * e + b + f
                    PrimaryDimKey = StringTable.GetString26()
                    PrimaryKeys.Add(StringTable.GetString19())
                    PrimaryKeys.Add(StringTable.GetString19())
                    PrimaryKeys.Add(StringTable.GetString19())
                    PrimaryKeys.Add(StringTable.GetString20())
                    PrimaryKeys.Add(StringTable.GetString20())
                    PrimaryKeys.Add(StringTable.GetString17())
                    PrimaryKeys.Add(StringTable.GetString21())
                    SecondaryDimKey = StringTable.GetString24()
                    SecondaryKeys.Add(StringTable.GetString19())
                    SecondaryKeys.Add(StringTable.GetString20())
                Case StringTable.GetString82()
                    ' A zero f would divide by zero, so j is set to 0 instead.
                    If f = 0 Then
                        j = 0
                    Else
                        j = h / f
                    End If
            End Select

            ' Sorting fixes the key order in the note and also decides which part
            ' AdjustLinkedDimensions tries first.
            PrimaryKeys.Sort()
            SecondaryKeys.Sort()

            If Not hasCachedFormula Then
                If PrimaryDimKey <> StringTable.GetString15() Then
                    ' Writes the total key, then each part followed by GetString132, then drops
                    ' the last two characters, which come after the final part.
                    Me.FormulaNote += StringTable.GetString88() & PrimaryDimKey & StringTable.GetString131()
                    For Each key As String In PrimaryKeys
                        Me.FormulaNote += key & StringTable.GetString132()
                    Next
                    Me.FormulaNote = Me.FormulaNote.Substring(0, Me.FormulaNote.Length - 2)
                End If
                If SecondaryDimKey <> StringTable.GetString15() Then
                    Me.FormulaNote += StringTable.GetString88() & SecondaryDimKey & StringTable.GetString131()
                    For Each key As String In SecondaryKeys
                        Me.FormulaNote += key & StringTable.GetString132()
                    Next
                    Me.FormulaNote = Me.FormulaNote.Substring(0, Me.FormulaNote.Length - 2)
                End If
                ' Reached only when hasCachedFormula is False, so Add never sees a key that is
                ' already present.
                FormulaCache.Add(bendingtype, FormulaNote)
            End If

            CalculateTotalLength(a, b, c, d, e, f, g, j, h, o, k, False)

            ' Snapshot of the derived values. ApplyFixedDimensions writes them back, where a 0
            ' removes that key.
            FixedDimensions = New Double() {a, b, c, d, e, f, g, h, j, k, o, r}

            '-- Check if Squared formula is making dimensions too big --
            For Each value As Double In New Double() {a, b, c, d, e, f, g, h, j, k, o, r}
                ' keyIndex walks AllDimensionKeys in step with the value array.
                valueText = CStr(value)
                dimKey = AllDimensionKeys()(keyIndex)
                ' Both sides go through CStr and CDbl. A gap above 0.1 between a derived value and
                ' the stored value adds a warning naming the key.
                If Math.Abs(CDbl(CStr(Me.Dimension(dimKey))) - CDbl(valueText)) > 0.1 Then
                    DimensionWarnings = DimensionWarnings & StringTable.GetString133() & dimKey & StringTable.GetString88()
                End If
                keyIndex += 1
            Next

            dimensionsValidated = True
            Return False
        End Function

        ''' <summary>
        ''' Returns the total length, defaulting to a + b + c + d + e + f + g. When addNote is True,
        ''' it also appends the length formula to FormulaNote.
        ''' </summary>
        Private Function CalculateTotalLength(a As Double, b As Double, c As Double, d As Double, e As Double, f As Double, g As Double, j As Double,
                           h As Double, o As Double, k As Double, Optional addNote As Boolean = False) As Double
            Dim total As Double = a + b + c + d + e + f + g

            If addNote Then Me.FormulaNote += StringTable.GetString134()

            Select Case bendingtype
                ' For this type j is recomputed from h and f, so the j passed in is ignored.
                Case StringTable.GetString82()
                    If f = 0 Then
                        j = 0
                    Else
                        j = h / f
                    End If
                    ' For example, o = 100, f = 50, h = 500 and k = 0 give j = 10, and
                    ' 10·√(314.16² + 50²) ≈ 3181.1, plus a + g.
                    total = j * Math.Sqrt((o * Math.PI) ^ 2 + f ^ 2) + k * o * Math.PI + a + g
                    If addNote Then
                        Me.FormulaNote += StringTable.GetString135()
                        Me.FormulaNote += StringTable.GetString136()
                        Me.FormulaNote += StringTable.GetString137()
                        Me.FormulaNote += StringTable.GetString138()
                    End If
                Case StringTable.GetString43()
                    ' c counts four times and d twice, matching the repeated segments of this
                    ' shape.
                    total = a + b + c * 4 + d * 2 + e + f + g
                    If addNote Then
                        Me.FormulaNote += StringTable.GetString139()
                    End If
                Case StringTable.GetString64()
                    ' c counts six times, d three times and e twice.
                    total = a + b + c * 6 + d * 3 + e * 2 + f + g
                    If addNote Then
                        Me.FormulaNote += StringTable.GetString140()
                    End If
                Case Else
                    If addNote Then
                        ' The note lists only the letters a through g that the bending table
                        ' provides for this type. The loop then trims the two characters after the
                        ' last letter.
                        Dim arr As String() = {StringTable.GetString16(), StringTable.GetString17(), StringTable.GetString18(), StringTable.GetString19(),
                                               StringTable.GetString20(), StringTable.GetString21(), StringTable.GetString22()} '- A B C D E F G -

                        For Each Letter As String In arr
                            If CyriRa.RebarItem.CheckBendingAvailableDim(Me.bendingtype, Letter) Then
                                Me.FormulaNote += Letter & StringTable.GetString132()
                            End If
                        Next

                        ' If none of a to g is available for this type, this cuts two characters
                        ' from the text that was already there.
                        Me.FormulaNote = Me.FormulaNote.Substring(0, Me.FormulaNote.Length - 2)
                    End If
            End Select

            Return total
        End Function

#End Region

        ''' <summary>
        ''' Commits the last validated values to the dimension list and recalculates tlength from
        ''' them without touching the note. It needs a prior ValidateDimensions, since
        ''' FixedDimensions starts as Nothing.
        ''' </summary>
        Public Sub ApplyFixedDimensions()
            Dim cnt As Integer
            For Each dim_i As Double In Me.FixedDimensions
                ' Zero values delete their keys through the setter, so this can shrink bendings.
                Me.Dimension(CyriRa.RebarItem.AllDimensionKeys()(cnt)) = dim_i
                cnt += 1
            Next
            tlength = CalculateTotalLength(Me.Dimension(StringTable.GetString16()), Me.Dimension(StringTable.GetString17()), Me.Dimension(StringTable.GetString18()), Me.Dimension(StringTable.GetString19()),
                            Me.Dimension(StringTable.GetString20()), Me.Dimension(StringTable.GetString21()), Me.Dimension(StringTable.GetString22()), Me.Dimension(StringTable.GetString24()),
                            Me.Dimension(StringTable.GetString23()), Me.Dimension(StringTable.GetString26()), Me.Dimension(StringTable.GetString25()), False)
        End Sub

        ''' <summary>
        ''' The order of x and y does not affect the result, since both are squared.
        ''' </summary>
        Private Sub Hypotenuse(x As Double, y As Double, ByRef result As Double)
            result = Math.Sqrt(y * y + x * x)
        End Sub

        ''' <summary>
        ''' Answers whether a bending type defines a given dimension. The table is read on the first
        ''' call from a file found under the parent of the application directory.
        ''' </summary>
        Public Shared Function CheckBendingAvailableDim(BendType As String, Parameter As String) As Boolean
            Dim value As String
            If BendingTable Is Nothing Then
                Dim content As String = IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetDirectoryName(My.Application.Info.DirectoryPath), StringTable.GetString141(), StringTable.GetString142()))
                BendingTable = New RTable(content, False)
            End If
            Try
                ' Nothing counts as GetString15, so both give False. Any lookup exception also
                ' gives False.
                value = CStr(BendingTable.LookUp(BendType, Parameter))
                If value = Nothing Then
                    value = StringTable.GetString15()
                End If
                Return Not value.Equals(StringTable.GetString15())
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Called at the start of every 180 and 90 hook lookup. It passes the imperial and metric
        ''' file names to md_Commands.LoadTable with the shared hook table fields.
        ''' </summary>
        Friend Shared Sub LoadHookTables()

            Dim tableFile As String = StringTable.GetString143()

            md_Commands.LoadTable(StringTable.GetString141(), tableFile, ImperialHookTable, StringTable.GetString144())

            tableFile = StringTable.GetString145()

            md_Commands.LoadTable(StringTable.GetString141(), tableFile, MetricHookTable, StringTable.GetString144())
        End Sub
        ''' <summary>
        ''' The stirrup counterpart, used by the stirrup 90 and 135 lookups.
        ''' </summary>
        Friend Shared Sub LoadStirrupTables()

            Dim tableFile As String = StringTable.GetString146()

            md_Commands.LoadTable(StringTable.GetString141(), tableFile, ImperialStirrupTable, StringTable.GetString147())

            tableFile = StringTable.GetString148()

            md_Commands.LoadTable(StringTable.GetString141(), tableFile, MetricStirrupTable, StringTable.GetString147())
        End Sub

        ''' <summary>
        ''' Looks up the weight for the diameter in the weight table of the bar's own unit system,
        ''' then converts it across unit systems with a fixed factor when the bar and the drawing
        ''' setting differ.
        ''' </summary>
        Public Function Weight() As Double
            Dim result As Double
            Dim table As RTable
            If diameterInMetric Then
                table = md_Commands.MetricWeightTable
            Else
                table = md_Commands.ImperialWeightTable
            End If
            Try
                ' Uses the diameter's text as the row key and reads the column at index 1.
                result = CDbl(table.LookUpAt(diameter.ToString, 1))
            Catch ex As Exception
                Try
                    ' For an unlisted diameter, the GetString90 row is scaled by diameter² / 100.
                    ' For example, diameter 12 gives that value × 1.44. Two editor messages report
                    ' the fallback. A second failure leaves the result at 0.
                    result = CDbl(table.LookUpAt(StringTable.GetString90(), 1))
                    result = result / 100 * diameter ^ 2
                    JTBW_AutoCAD.Commons1.ThisEditor().WriteMessage(StringTable.GetString149() & diameter.ToString)
                    JTBW_AutoCAD.Commons1.ThisEditor().WriteMessage(StringTable.GetString150())
                Catch ex2 As Exception
                End Try
            End Try
            ' A metric bar in imperial mode divides by the factor, and an imperial bar in metric
            ' mode multiplies by it. Matching systems keep the table value.
            If diameterInMetric And My.Settings.Imperial Then
                result /= 1.4881627296587925
            ElseIf Not diameterInMetric And Not My.Settings.Imperial Then
                result *= 1.4881627296587925
            End If
            Return result
        End Function

        ''' <summary>
        ''' Replaces each positive A and G with the table's hook length for this diameter, and J
        ''' with the table's j column. The hook table follows the bar's unit flag, and the results
        ''' are converted to the drawing's unit setting.
        ''' </summary>
        Public Shared Sub pGetStandard180Hook(ByRef A As Double, ByRef G As Double, ByRef J As Double, diameter As Double, bendingtype As String, ismetric As Boolean, ByRef err As Boolean)
            LoadHookTables()
            err = False
            Dim hookLength, savedJ As Double
            ' For type GetString43, J is saved here and restored at the end, so that type keeps
            ' the j it brought in.
            If bendingtype = StringTable.GetString43() Then
                savedJ = J
            End If
            ' Values of 0 or less mean no hook on that end. They only matter through whether they
            ' are positive, because the table value replaces them.
            If A > 0 Then
                hookLength = A
            End If
            If G > 0 Then
                hookLength = G
            End If
            Dim table As RTable
            If ismetric Then
                table = MetricHookTable
            Else
                table = ImperialHookTable
            End If
            ' Without a positive end, no lookup happens and J keeps its incoming value.
            If hookLength > 0 Then
                Try
                    hookLength = CDbl(table.LookUp(CStr(diameter), StringTable.GetString151()))
                Catch ex As Exception
                    hookLength = 0
                    err = True
                End Try
                Try
                    ' A failed lookup of either column sets err and zeroes that value. The other
                    ' value is still attempted.
                    J = CDbl(table.LookUp(CStr(diameter), StringTable.GetString24()))
                Catch ex As Exception
                    J = 0
                    err = True
                End Try
                ' Metric table values are divided by 25.4 in imperial mode. Imperial values go
                ' through Commons.ConvertInchToMetric in metric mode.
                If ismetric And My.Settings.Imperial Then
                    hookLength /= 25.4
                    J = J / 25.4
                ElseIf Not ismetric And Not My.Settings.Imperial Then
                    hookLength = Commons.ConvertInchToMetric(hookLength, 5)
                    J = Commons.ConvertInchToMetric(J, 5)
                End If
            End If
            ' Both ends receive the same length. An end that was not positive stays unchanged.
            If A > 0 Then
                A = hookLength
            End If
            If G > 0 Then
                G = hookLength
            End If
            If bendingtype = StringTable.GetString43() Then
                J = savedJ
            End If
        End Sub

        ''' <summary>
        ''' Same flow as the 180 lookup, using column GetString152 of the reinforcement hook tables,
        ''' with no J output.
        ''' </summary>
        Public Shared Sub pGetStandard90Hook(ByRef A As Double, ByRef G As Double, diameter As Double, ismetric As Boolean, ByRef err As Boolean)
            LoadHookTables()
            err = False
            Dim hookLength As Double
            If A > 0 Then
                hookLength = A
            End If
            If G > 0 Then
                hookLength = G
            End If
            Dim table As RTable
            If ismetric Then
                table = MetricHookTable
            Else
                table = ImperialHookTable
            End If
            ' The unit conversion sits inside the Try, so a failed lookup skips it and leaves 0
            ' with err set.
            If hookLength > 0 Then
                Try
                    hookLength = CDbl(table.LookUp(CStr(diameter), StringTable.GetString152()))
                    If ismetric And My.Settings.Imperial Then
                        hookLength /= 25.4
                    ElseIf Not ismetric And Not My.Settings.Imperial Then
                        hookLength = Commons.ConvertInchToMetric(hookLength, 5)
                    End If
                Catch ex As Exception
                    hookLength = 0
                    err = True
                End Try
            End If
            If A > 0 Then
                A = hookLength
            End If
            If G > 0 Then
                G = hookLength
            End If
        End Sub

        ''' <summary>
        ''' Reads column GetString152 of the stirrup tables instead of the hook tables. Otherwise it
        ''' works like the 90 hook lookup.
        ''' </summary>
        Public Shared Sub pGetStandard90HookForStirrup(ByRef A As Double, ByRef G As Double, diameter As Double, ismetric As Boolean, ByRef err As Boolean)
            LoadStirrupTables()
            err = False
            Dim hookLength As Double
            ' The ElseIf only picks the starting value. Both positive ends still receive the table
            ' value below.
            If A > 0 Then
                hookLength = A
            ElseIf G > 0 Then
                hookLength = G
            End If
            Dim table As RTable
            If ismetric Then
                table = MetricStirrupTable
            Else
                table = ImperialStirrupTable
            End If
            If hookLength > 0 Then
                Try
                    hookLength = CDbl(table.LookUp(CStr(diameter), StringTable.GetString152()))
                    If ismetric And My.Settings.Imperial Then
                        hookLength /= 25.4
                    ElseIf Not ismetric And Not My.Settings.Imperial Then
                        hookLength = Commons.ConvertInchToMetric(hookLength, 5)
                    End If
                Catch ex As Exception
                    hookLength = 0
                    err = True
                End Try
            End If
            If A > 0 Then
                A = hookLength
            End If
            If G > 0 Then
                G = hookLength
            End If
        End Sub

        ''' <summary>
        ''' Reads column GetString153 of the stirrup tables. H is accepted ByRef, but its value is
        ''' not changed.
        ''' </summary>
        Public Shared Sub pGetStandard135HookForStirrup(ByRef A As Double, ByRef G As Double, ByRef H As Double, diameter As Double, ismetric As Boolean, ByRef err As Boolean)
            LoadStirrupTables()
            err = False
            Dim hookLength As Double
            If A > 0 Then
                hookLength = A
            End If
            If G > 0 Then
                hookLength = G
            End If
            Dim table As RTable
            If ismetric Then
                table = MetricStirrupTable
            Else
                table = ImperialStirrupTable
            End If
            ' The unit conversion matches the other hook lookups: divide by 25.4, or convert inch
            ' values to metric.
            If hookLength > 0 Then
                Try
                    hookLength = CDbl(table.LookUp(CStr(diameter), StringTable.GetString153()))
                    If ismetric And My.Settings.Imperial Then
                        hookLength /= 25.4
                    ElseIf Not ismetric And Not My.Settings.Imperial Then
                        hookLength = Commons.ConvertInchToMetric(hookLength, 5)
                    End If
                Catch ex As Exception
                    hookLength = 0
                    err = True
                End Try
            End If
            If A > 0 Then
                A = hookLength
            End If
            If G > 0 Then
                G = hookLength
            End If
        End Sub

        ''' <summary>
        ''' A bending type that starts with a digit counts as a reinforcement bar. An empty
        ''' bendingtype makes Substring throw.
        ''' </summary>
        Public ReadOnly Property IsReinfBar As Boolean
            Get
                Return IsNumeric(bendingtype.Substring(0, 1))
            End Get
        End Property

        Public ReadOnly Property IsStirrup As Boolean
            Get
                Return Not IsReinfBar
            End Get
        End Property

        ''' <summary>
        ''' Two items match when diameter, unit system, bending type and total length agree. Lengths
        ''' may differ by up to 0.1 in imperial mode and 2 otherwise. For the GetString28 type only
        ''' the total length counts. Otherwise both items need the same number of dimensions, and
        ''' each dimension needs a counterpart with the same key within tolerance. When
        ''' md_Commands.MatchOldMarks is set, oldMark must also be equal.
        ''' </summary>
        Public Function matches(rebar2 As RebarItem) As Boolean
            ' Floating-point diameters are compared exactly. Length tolerance is 0.1 in imperial
            ' mode and 2 otherwise, through Commons.EqualX.
            If diameter = rebar2.diameter AndAlso diameterInMetric = rebar2.diameterInMetric AndAlso
                Commons.EqualX(tlength, rebar2.tlength, CDbl(IIf(My.Settings.Imperial, 0.1, 2))) AndAlso bendingtype = rebar2.bendingtype Then
                If bendingtype = StringTable.GetString28() Then
                    If md_Commands.MatchOldMarks Then
                        Return oldMark = rebar2.oldMark
                    End If
                    Return True
                End If
                ' Both lists have the same count, so only one direction is checked. For each key,
                ' only the first pair with that key in rebar2 is compared.
                If bendings.Count = rebar2.bendings.Count Then
                    For Each pair As KeyValuePair(Of String, Double) In bendings
                        Dim found As Boolean = False
                        For Each other As KeyValuePair(Of String, Double) In rebar2.bendings
                            If pair.Key = other.Key Then
                                found = Commons.EqualX(pair.Value, other.Value, CDbl(IIf(My.Settings.Imperial, 0.1, 2)))
                                Exit For
                            End If
                        Next
                        If Not found Then
                            Return False
                        End If
                    Next
                    If md_Commands.MatchOldMarks Then
                        Return oldMark = rebar2.oldMark
                    End If
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' Builds the items for one block reference inside mDwg's transaction. Multiplier, bending
        ''' text, bar list name and mark handle are read once and shared by every callout attribute
        ''' of the block.
        ''' </summary>
        Public Shared Function GenRebars(abref As JTBW_AutoCAD.AcadBlockReference, mDwg As JTBW_AutoCAD.AcadDrawing) As List(Of RebarItem)
            Dim ids As List(Of ObjectId)
            Dim att As AttributeReference = Nothing
            Dim text As String
            Dim bending As String = StringTable.GetString15()
            Dim barListName As String = StringTable.GetString15()
            Dim bendingHandle As Handle
            Dim multiplierValue As Integer = 1
            Dim rebars As New List(Of RebarItem)

            ' Only the first attribute with each tag is used. A missing multiplier attribute
            ' leaves the factor at 1.
            ids = abref.GetAtts(StringTable.GetString154(), Nothing)
            If ids.Count > 0 Then
                att = CType(mDwg.Transaction.GetObject(ids(0), OpenMode.ForRead), AttributeReference)
                If att.TextString = StringTable.GetString15() Then
                    multiplierValue = 1
                Else
                    ' Val reads the leading number. A text that Val reads as 0 gives a multiplier
                    ' of 0, which then zeroes count.
                    multiplierValue = CInt(Val(att.TextString))
                End If
            End If

            ids = abref.GetAtts(StringTable.GetString155(), Nothing)
            If ids.Count > 0 Then
                att = CType(mDwg.Transaction.GetObject(ids(0), OpenMode.ForRead), AttributeReference)
                bending = att.TextString
                bendingHandle = att.Handle
            End If

            ids = abref.GetAtts(StringTable.GetString156(), Nothing)
            If ids.Count > 0 Then
                att = CType(mDwg.Transaction.GetObject(ids(0), OpenMode.ForRead), AttributeReference)
                barListName = att.TextString
            End If

            ' Only the handle is kept here. The mark text is read later, and only when old marks
            ' are matched.
            ids = abref.GetAtts(StringTable.GetString157(), Nothing)
            Dim markHandle As Handle
            Dim rebar As RebarItem
            If ids.Count > 0 Then
                markHandle = ids(0).Handle
            End If

            ids = abref.GetAtts(StringTable.GetString158(), Nothing)
            ' Every attribute with this tag is scanned. Only texts that contain the imperial or
            ' the metric rebar symbol become items.
            For Each id As ObjectId In ids
                att = CType(mDwg.Transaction.GetObject(id, OpenMode.ForRead), AttributeReference)
                text = att.TextString
                If text.IndexOf(My.Settings.RebarSymbolI) >= 0 OrElse text.IndexOf(My.Settings.RebarSymbolM) >= 0 Then
                    rebar = New RebarItem(text, bending, barListName, att.Handle, JTBW_AutoCAD.Commons1.ThisFileName(mDwg.Database), markHandle, multiplierValue)
                    rebar.bendingID = bendingHandle
                    ' A callout whose size could not be parsed gives diameter 0 and is dropped.
                    If rebar.diameter <> 0 Then
                        rebars.Add(rebar)
                    End If
                End If
            Next

            Dim oldMarks As String()
            Dim markIndex As Integer
            If rebars.Count <> 0 AndAlso md_Commands.MatchOldMarks Then
                Try
                    ' The mark attribute text is split at ';', and its pieces are handed out to
                    ' the items in order.
                    oldMarks = abref.GetAttString(StringTable.GetString157()).Split(";"c)
                    For Each rebar In rebars
                        ' An old mark inside the item's own tag wins. Text after GetString159 is
                        ' taken by skipping two characters, then trimmed.
                        If rebar.oldDiaMarkTag.Contains(StringTable.GetString159()) Then
                            rebar.oldMark = rebar.oldDiaMarkTag.Substring(rebar.oldDiaMarkTag.IndexOf(StringTable.GetString159()) + 2)
                            rebar.oldMark = rebar.oldMark.Trim
                        Else
                            Try
                                ' An index past the end of oldMarks is ignored, and oldMark keeps
                                ' its previous value.
                                rebar.oldMark = oldMarks(markIndex)
                            Catch ex As Exception
                            End Try
                        End If
                        If rebar.oldMark Like StringTable.GetString160() Then
                            rebar.oldMark = StringTable.GetString15()
                        End If
                        ' The index advances for every item, including those that took their mark
                        ' from the tag, so positions stay aligned with attribute order.
                        markIndex += 1
                    Next
                Catch ex As Exception
                End Try
            End If
            Return rebars
        End Function

        ''' <summary>
        ''' Writes back the new mark, the new diameter and mark tag, and the bending text. Owners of
        ''' changed callout attributes are added to brefToMakeFit once each, for the caller.
        ''' </summary>
        Public Sub UpdateValuesToAttributes(tran As Transaction, mDwg As JTBW_AutoCAD.AcadDrawing, brefToMakeFit As List(Of ObjectId))
            Dim id As ObjectId
            Dim att, markAtt As AttributeReference
            Dim markHandle As Handle = markID
            If markHandle.Value = 0 Then
                markAtt = Nothing
            Else
                id = JTBW_AutoCAD.Commons2.Handent(markHandle, mDwg)
                markAtt = TryCast(tran.GetObject(id, OpenMode.ForWrite), AttributeReference)
                ' An existing mark text is kept, and the new mark is appended after GetString161.
                If markAtt.TextString = StringTable.GetString15() Then
                    markAtt.TextString = mark
                Else
                    markAtt.TextString = markAtt.TextString & StringTable.GetString161() & mark
                End If
            End If

            id = JTBW_AutoCAD.Commons2.Handent(attID, mDwg)
            att = TryCast(tran.GetObject(id, OpenMode.ForWrite), AttributeReference)
            ' The comparison runs on the upper-cased text, so the rewritten callout ends up
            ' upper-cased as a whole.
            If oldDiaMarkTag <> StringTable.GetString15() AndAlso att.TextString.ToUpper.Contains(oldDiaMarkTag) Then
                ' GetString163 is appended after the new tag only when the old tag matches the
                ' GetString162 pattern.
                att.TextString = att.TextString.ToUpper.Replace(oldDiaMarkTag, CStr(Dia_Mark_Tag() + IIf(oldDiaMarkTag Like StringTable.GetString162(), StringTable.GetString163(), StringTable.GetString15())))
                If Not brefToMakeFit.Contains(att.OwnerId) Then
                    brefToMakeFit.Add(att.OwnerId)
                End If
            End If

            ' A bending handle that resolves to no object skips the write. Straight bars then
            ' write BendingText's empty result.
            id = JTBW_AutoCAD.Commons2.Handent(bendingID, mDwg)
            If Not (id = Nothing) Then
                att = TryCast(tran.GetObject(id, OpenMode.ForWrite), AttributeReference)
                att.TextString = BendingText()
            End If
        End Sub

        ''' <summary>
        ''' Splits a callout into count, diameter, unit system, length and mark tag, relative to the
        ''' rebar symbol. The imperial symbol is tried first, and a callout with neither symbol
        ''' yields zeros.
        ''' </summary>
        Public Shared Sub ParseCallout(ByRef callout As String, ByRef dia As Double, ByRef count As Integer, ByRef markStr As String, ByRef tlength As Double, ByRef Metric As Boolean, Optional defaultplainlengthasmetric As Boolean = True)
            Dim text As String = callout
            Dim symbol As String = My.Settings.RebarSymbolI
            Metric = False
            Dim prefix As String
            Dim pos As Integer = text.IndexOf(symbol)
            If pos = -1 Then
                Metric = True
                symbol = My.Settings.RebarSymbolM
                pos = text.IndexOf(symbol)
            End If
            If pos = -1 Then
                dia = 0
                count = 0
                markStr = StringTable.GetString15()
                tlength = 0
                Return
            End If

            ' The text before the symbol is the count. When it contains GetString82, the first two
            ' pieces split at 'X' are multiplied, so pieces 2 and 5 give 10.
            prefix = text.Substring(0, pos).ToUpper
            Dim sizeText As String
            If prefix.Contains(StringTable.GetString82()) Then
                Dim countParts As String() = prefix.Split("X"c)
                count = CInt(Val(countParts(0)) * Val(countParts(1)))
            Else
                count = CInt(Val(prefix))
            End If
            ' A missing or non-numeric count becomes 1.
            If count = 0 Then
                count = 1
            End If

            ' Skips exactly one character after the symbol's position.
            text = text.Substring(pos + 1).ToUpper
            ' The size ends at the first 'X', else at GetString159, else at GetString163. For
            ' example, 12X3000 gives a size text of 12.
            pos = text.IndexOf("X"c)
            If pos < 0 Then
                pos = text.IndexOf(StringTable.GetString159())
            End If
            If pos < 0 Then
                pos = text.IndexOf(StringTable.GetString163())
            End If
            If pos > 0 Then
                sizeText = text.Substring(0, pos)
            Else
                sizeText = text.Substring(0)
            End If
            ' Val stops at the first non-numeric character, so trailing letters in the size text
            ' are ignored.
            dia = Val(sizeText)

            Try
                ' With no separator, pos is -1 and Substring throws. The Catch then returns only
                ' the symbol and the size.
                markStr = text.Substring(pos)
                ' A length part: the text after its first character is read as a length, and plain
                ' numbers count as metric unless defaultplainlengthasmetric is False.
                If markStr.Substring(0, 1).ToUpper = StringTable.GetString82() Then
                    Dim plainAsMetric As Boolean
                    If defaultplainlengthasmetric Then
                        plainAsMetric = True
                    Else
                        plainAsMetric = Not Commons.Settings_Imperial
                    End If
                    tlength = Commons.ValX(markStr.Substring(1), plainAsMetric)

                    ' Scans from the third character while the characters belong to the listed
                    ' set. The first other character cuts markStr short.
                    pos = 1
                    Do
                        pos += 1
                        If pos >= markStr.Length Then
                            markStr = markStr.Substring(0)
                            Exit Do
                        End If
                        Select Case markStr.Substring(pos, 1)
                            Case StringTable.GetString28(), StringTable.GetString32(), StringTable.GetString36(), StringTable.GetString33(),
                                 StringTable.GetString37(), StringTable.GetString34(), StringTable.GetString38(), StringTable.GetString35(),
                                 StringTable.GetString39(), StringTable.GetString89(), StringTable.GetString164(), StringTable.GetString165(),
                                 StringTable.GetString166(), StringTable.GetString167(), StringTable.GetString168(), StringTable.GetString163()
                            Case Else
                                If CStr(markStr.Last()) = StringTable.GetString15() Then
                                    markStr = markStr.Substring(0, pos)
                                Else
                                    markStr = markStr.Substring(0, pos - 1)
                                End If
                                Exit Do
                        End Select
                    Loop

                    ' The matched part of the caller's callout string is rewritten as its first
                    ' character, GetString163 and the formatted length.
                    If markStr <> StringTable.GetString15() Then
                        Dim lengthText As String = Commons.Length2Text(tlength, True, True, 1)
                        callout = callout.Replace(markStr, markStr.Substring(0, 1) & StringTable.GetString163() & lengthText)
                    End If
                ElseIf markStr.Substring(0, 2) = StringTable.GetString159() Then
                    Dim markText As String = markStr.Substring(2)
                    Dim markParts As String() = markText.Split(" "c)
                    If markText Like StringTable.GetString169() Then
                        markText = markParts(1)
                        If Not IsNumeric(markText.Substring(0, 1)) Then
                            markText = StringTable.GetString15()
                        End If
                        markStr = StringTable.GetString170() & markText
                    Else
                        markText = markParts(0)
                        If Not IsNumeric(markText.Substring(0, 1)) Then
                            markText = StringTable.GetString15()
                        End If
                        markStr = StringTable.GetString159() & markText
                    End If
                Else
                    markStr = StringTable.GetString15()
                End If
                ' The returned tag always starts with the found symbol and the raw size text.
                markStr = symbol & sizeText & markStr
            Catch ex As Exception
                markStr = symbol & sizeText
            End Try
        End Sub

        ''' <summary>
        ''' IIf returns Object, so this property does too.
        ''' </summary>
        Public ReadOnly Property DiameterText As Object
            Get
                Return IIf(diameterInMetric, My.Settings.RebarSymbolM, My.Settings.RebarSymbolI) + diameter.ToString
            End Get
        End Property

        ''' <summary>
        ''' Builds an item from a callout text and a bending attribute text, taking the next ItemId.
        ''' It leaves tlength either derived from the bending dimensions or taken from the callout.
        ''' </summary>
        Public Sub New(callout As String, bending As String, ibarlistName As String, iattID As Handle, idwgName As String, imarkID As Handle, Optional NewMultiplier As Integer = 1)
            ItemId = Index
            Index += 1
            multiplier = NewMultiplier
            mBarListName = ibarlistName.ToUpper
            dwgName = idwgName
            attID = iattID
            markID = imarkID
            bendings = New List(Of KeyValuePair(Of String, Double))
            ' Skipped for a callout equal to GetString15, which leaves diameter 0. GenRebars drops
            ' such items.
            If callout <> StringTable.GetString15() Then
                ParseCallout(callout, diameter, count, oldDiaMarkTag, tlength, diameterInMetric, True)
            End If
            ' Applied once, after parsing. For example, a count of 4 with a multiplier of 3 gives
            ' 12.
            count = multiplier * count

            Dim pair As KeyValuePair(Of String, Double)
            If bending <> StringTable.GetString15() Then
                ' The bending text is upper-cased and split at commas. This is the inverse of
                ' BendingText's output.
                Dim entries As String() = bending.ToUpper.Split(","c)
                tlength = 0
                Dim keyValue As String()
                For Each entry As String In entries
                    ' An entry containing GetString171 holds the type, read from the sixth
                    ' character on.
                    If entry.Contains(StringTable.GetString171()) Then
                        bendingtype = entry.Substring(5).Trim
                    Else
                        ' Other entries must hold exactly one '='. Anything else is ignored.
                        keyValue = entry.Split("="c)
                        If keyValue.Length = 2 Then
                            pair = New KeyValuePair(Of String, Double)(keyValue(0).Trim, Commons.Text2Length(keyValue(1)))
                            bendings.Add(pair)
                        End If
                    End If
                Next
                ' tlength was zeroed above, so the total now comes only from the parsed
                ' dimensions.
                ValidateDimensions()
            Else
                ' Without bending text, the item is straight, and its single dimension is the
                ' callout length.
                bendingtype = StringTable.GetString28()
                pair = New KeyValuePair(Of String, Double)(StringTable.GetString17(), tlength)
                bendings.Add(pair)
            End If
        End Sub

        ''' <summary>
        ''' Produces the text the callout constructor parses back: GetString171, the type, then one
        ''' GetString172, key, GetString131 and length group for each nonzero dimension.
        ''' </summary>
        Public Function BendingText() As String
            If bendingtype = StringTable.GetString28() Then
                Return StringTable.GetString15()
            End If
            Dim text As String = StringTable.GetString171() & bendingtype
            For Each pair As KeyValuePair(Of String, Double) In bendings
                If pair.Value <> 0 Then
                    text = text & StringTable.GetString172() & pair.Key & StringTable.GetString131() & Commons.Length2Text(pair.Value, False, False, 1)
                End If
            Next
            Return text
        End Function

        Public Property Dimension(key As String) As Double
            Get
                ' Keys are compared exactly after upper-casing, and the first match wins. A
                ' missing key reads as 0.
                key = key.ToUpper
                For Each pair As KeyValuePair(Of String, Double) In bendings
                    If pair.Key = key Then
                        Return pair.Value
                    End If
                Next
                Return 0
            End Get
            Set(value As Double)
                ' pos ends at the index of the first matching key, or at Count when none matches.
                Dim pos As Integer = 0
                key = key.ToUpper
                For Each pair As KeyValuePair(Of String, Double) In bendings
                    If pair.Key = key Then
                        Exit For
                    End If
                    pos += 1
                Next
                ' The absent-key check comes first, so setting 0 on a missing key appends a zero
                ' entry instead of doing nothing.
                If pos = bendings.Count Then
                    bendings.Add(New KeyValuePair(Of String, Double)(key, value))
                ElseIf value = 0 Then
                    bendings.RemoveAt(pos)
                Else
                    bendings(pos) = New KeyValuePair(Of String, Double)(key, value)
                End If
                ' Any write marks the item as not validated until ValidateDimensions runs again.
                dimensionsValidated = False
            End Set
        End Property

    End Class
End Namespace
