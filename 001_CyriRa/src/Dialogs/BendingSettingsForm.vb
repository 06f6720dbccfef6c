' Lets the user view and change the bending shape, dimensions, callouts, description, multiplier,
' barlist and scale of one or more selected AutoCAD block references. ApplyBlocks, or ApplyBlock
' for a single block, first calls AddControl to gather the dimension combos and build the shape
' menu. It then feeds every block's scale, rebar items and attributes into the combos, so a combo
' whose blocks disagree ends up showing the varies marker. While the user edits, TextChanged sets
' UserEdited, and the Validated handlers call UpdateFormulaNote, which builds a RebarItem from the
' combos and shows the recomputed values. OK writes every non-varying value back to each block and
' copies a few results into shared fields; isLoaded keeps change tracking quiet while loading.
Imports JTBW_AutoCAD
Imports CyriRa
Imports Localization
Imports AcDb = Autodesk.AutoCAD.DatabaseServices

Namespace Dialogs
Partial Friend Class BendingSettingsForm

    ''' <summary>
    ''' Shared copies of the trimmed callout texts and the barlist text last committed by OK, so
    ''' they can be read after the dialog closes. Each one is set only when its combo did not show
    ''' the varies marker.
    ''' </summary>
    Public Shared Callout1Text As String
    Public Shared Callout2Text As String
    Public Shared BarlistText As String
    ''' <summary>
    ''' Set by OK to the summary built for the last block in blkRefs.
    ''' </summary>
    Public Shared AttributeSummary As String

    ''' <summary>
    ''' False while ApplyBlocks fills the combos and true afterwards. TxBendChanged checks it so
    ''' that loading does not count as a change, and CheckCallout passes its negation to
    ''' ParseCallout.
    ''' </summary>
    Private isLoaded As Boolean
    ''' <summary>
    ''' Set by TxBendChanged when callout or description text changes after loading has finished.
    ''' </summary>
    Public Shared ChangedAfterLoad As Boolean

    ''' <summary>
    ''' Parent folder of the application directory. Shape images are read from its GetString141
    ''' subfolder, both when the menu is built and in UpdateBendType.
    ''' </summary>
    Private dwgDir As String
    Private acadDwg As AcadDrawing
    Private blkRef As AcadBlockReference
    ''' <summary>
    ''' Blocks the dialog edits. The For Each loops in OkButton_Click use the blkRef field as their
    ''' loop variable, so blkRef holds the last block visited.
    ''' </summary>
    Private blkRefs As List(Of AcadBlockReference)
    ''' <summary>
    ''' Dimension combos, found by name prefix and length in AddControl. Because the list is sorted
    ''' by name, OkButton_Click appends dimension parts to the summary in this order.
    ''' </summary>
    Private bendingtypeTxs As New List(Of ComboBox)

    ''' <summary>
    ''' True only while BuildRebarItem runs; TxCalloutValidated does not recompute during that time.
    ''' </summary>
    Private buildingRebar As Boolean

    ''' <summary>
    ''' Set by any TextChanged on a dimension or callout combo and cleared at the end of
    ''' UpdateFormulaNote. Validated handlers recompute only when it is set, so leaving an unedited
    ''' combo costs nothing.
    ''' </summary>
    Public UserEdited As Boolean

    ''' <summary>
    ''' Shared default of 1.0; OK replaces it whenever a non-varying, nonzero scale is committed.
    ''' </summary>
    Public Shared LastScale As Double = 1.0

    Public Sub New()

        InitializeComponent()

    End Sub

#Region "Core"

    ''' <summary>
    ''' Must run before anything uses bendingtypeTxs or dwgDir, which is why ApplyBlocks calls it
    ''' first. It restores the radio choice, hooks the dimension combos and fills BendingTypeMenu
    ''' from the image files.
    ''' </summary>
    Private Sub AddControl()

        If My.Settings.AutoCalculate Then
            AutoCalRadio.Checked = True
        Else
            ManualRadio.Checked = True
        End If

        Dim cb As ComboBox
        ' Only the form's direct child controls are scanned, so a combo placed inside a container
        ' would not be found.
        For Each obj As Control In Controls
            If obj.Name.Substring(0, 2) = StringTable.GetString238() Then
                cb = DirectCast(obj, ComboBox)

                ' A three-character name is the two-character prefix plus a one-character key.
                ' Substring(2) later turns that name back into the dimension key, and longer names
                ' with the same prefix are skipped.
                If cb.Name.Length = 3 Then
                    bendingtypeTxs.Add(cb)
                    AddHandler cb.Validated, AddressOf TxBendValidated
                    AddHandler cb.TextChanged, AddressOf TxBendTextChanged
                End If

            End If
        Next

        ' The callout combos mark UserEdited too, but they are kept out of bendingtypeTxs so they
        ' are never treated as dimensions.
        AddHandler Callout1Combo.TextChanged, AddressOf TxBendTextChanged
        AddHandler Callout2Combo.TextChanged, AddressOf TxBendTextChanged

        bendingtypeTxs.Sort(Function(a, b) a.Name.CompareTo(b.Name)) 'Make Debug easier to read

        ' GetDirectoryName applied to the application folder gives its parent folder.
        dwgDir = IO.Path.GetDirectoryName(My.Application.Info.DirectoryPath)

        Dim imageFiles As List(Of String) = IO.Directory.GetFiles(IO.Path.Combine(dwgDir, StringTable.GetString141()), StringTable.GetString239()).ToList

        ' Sorting compares file names without extension through CompareShapeNames, so the menu
        ' order follows shape-name order rather than path order.
        imageFiles.Sort(Function(a, b)
                            a = IO.Path.GetFileNameWithoutExtension(a)
                            b = IO.Path.GetFileNameWithoutExtension(b)
                            Return md_Commands.CompareShapeNames(a, b)
                        End Function)

        ' Each submenu is created the first time a shape needs it, so a group with no images gets
        ' no empty submenu.
        Dim secondPatternMenu, firstPatternMenu, highNumberMenu As ToolStripMenuItem
        firstPatternMenu = Nothing
        highNumberMenu = Nothing
        secondPatternMenu = Nothing
        Dim bendShapeName As String
        For Each imageFile As String In imageFiles
            ' The menu gets a copy, so the file is not kept locked; the copy goes with the form.
            Dim shapeImage As Image
            Using picture As Image = Image.FromFile(imageFile)
                shapeImage = New Bitmap(picture)
            End Using
            AddHandler Disposed, Sub() shapeImage.Dispose()
            bendShapeName = IO.Path.GetFileNameWithoutExtension(imageFile)

            ' For each of the two Like patterns, four named shapes stay at the top level and every
            ' other match goes into that pattern's submenu.
            If bendShapeName Like StringTable.GetString240() Then
                If (bendShapeName = StringTable.GetString71()) OrElse (bendShapeName = StringTable.GetString75()) OrElse (bendShapeName = StringTable.GetString98()) OrElse (bendShapeName = StringTable.GetString76()) Then
                    BendingTypeMenu.Items.Add(bendShapeName, shapeImage, AddressOf pmnSelected_Clicked)
                Else
                    If firstPatternMenu Is Nothing Then
                        firstPatternMenu = DirectCast(BendingTypeMenu.Items.Add(StringTable.GetString241()), ToolStripMenuItem)
                    End If

                    firstPatternMenu.DropDownItems.Add(bendShapeName, shapeImage, AddressOf pmnSelected_Clicked)
                End If
            ElseIf bendShapeName Like StringTable.GetString242() Then
                If (bendShapeName = StringTable.GetString53()) OrElse (bendShapeName = StringTable.GetString54()) OrElse (bendShapeName = StringTable.GetString55()) OrElse (bendShapeName = StringTable.GetString60()) Then
                    BendingTypeMenu.Items.Add(bendShapeName, shapeImage, AddressOf pmnSelected_Clicked)
                Else
                    If secondPatternMenu Is Nothing Then
                        secondPatternMenu = DirectCast(BendingTypeMenu.Items.Add(StringTable.GetString243()), ToolStripMenuItem)
                    End If

                    secondPatternMenu.DropDownItems.Add(bendShapeName, shapeImage, AddressOf pmnSelected_Clicked)
                End If
            ElseIf Val(bendShapeName) > 10 Then
                If highNumberMenu Is Nothing Then
                    highNumberMenu = DirectCast(BendingTypeMenu.Items.Add(StringTable.GetString244()), ToolStripMenuItem)
                End If
                highNumberMenu.DropDownItems.Add(bendShapeName, shapeImage, AddressOf pmnSelected_Clicked)
            Else
                BendingTypeMenu.Items.Add(bendShapeName, shapeImage, AddressOf pmnSelected_Clicked)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Always returns True. Each block needs at least two GetString158 attributes, because indices
    ''' 0 and 1 are read without a count check.
    ''' </summary>
    Public Function ApplyBlocks(blockDBs As List(Of AcadBlockReference), ByVal acadDrawing As AcadDrawing) As Boolean
        isLoaded = False
        AddControl()

        Dim combo As ComboBox
        Dim calloutBendingTypes As New List(Of String)
        Dim calloutItems As New List(Of RebarItem)

        blkRefs = blockDBs
        acadDwg = acadDrawing

        ' Every value goes through subUpdateCalloutTextboxes_AgainstFromblock, which adds it to
        ' the combo's Items only if it is new. After the loop, one item means all blocks agreed
        ' and several items mean they differ.
        For Each curblk As AcadBlockReference In blockDBs
            blkRef = curblk

            ' The absolute X scale factor is used, so a mirrored block with X = -2 shows "2".
            subUpdateCalloutTextboxes_AgainstFromblock(ScalesCombo, Math.Abs(curblk.BlockReference.ScaleFactors.X).ToString)

            Dim curbars As List(Of RebarItem) = RebarItem.GenRebars(curblk, acadDwg)
            Dim mainitem As RebarItem

            ' At most the first two rebar items of each block are collected, and the barlist name
            ' comes from the first.
            If curbars.Count > 0 Then
                mainitem = curbars(0)
                calloutItems.Add(mainitem)

                'Add item 2 (if any) to list
                If curbars.Count > 1 Then
                    calloutItems.Add(curbars(1))
                End If

                subUpdateCalloutTextboxes_AgainstFromblock(BarlistCombo, mainitem.BarListName(False))
            End If

            ' The first GetString158 attribute feeds Callout1Combo and the second feeds
            ' Callout2Combo.
            Dim attDBs As List(Of AcDb.ObjectId) = curblk.GetAtts(StringTable.GetString158(), Nothing)
            Dim att As AcDb.AttributeReference = CType(acadDwg.Transaction.GetObject(attDBs(0), AcDb.OpenMode.ForRead), AcDb.AttributeReference)

            subUpdateCalloutTextboxes_AgainstFromblock(Callout1Combo, att.TextString)

            att = CType(acadDwg.Transaction.GetObject(attDBs(1), AcDb.OpenMode.ForRead), AcDb.AttributeReference)

            subUpdateCalloutTextboxes_AgainstFromblock(Callout2Combo, att.TextString)

            ' Once a block lacks this attribute, the combo is disabled and given fixed text, and
            ' later blocks are not read for it. The multiplier below works the same way.
            If DescCombo.Enabled Then
                attDBs = curblk.GetAtts(StringTable.GetString245(), Nothing)
                If attDBs.Count > 0 Then
                    att = CType(acadDwg.Transaction.GetObject(attDBs(0), AcDb.OpenMode.ForRead), AcDb.AttributeReference)
                    subUpdateCalloutTextboxes_AgainstFromblock(DescCombo, att.TextString)
                Else
                    DescCombo.Enabled = False
                    DescCombo.Text = StringTable.GetString246()
                End If
            End If

            If MultiplierCombo.Enabled Then
                attDBs = curblk.GetAtts(StringTable.GetString154(), Nothing)
                If attDBs.Count > 0 Then
                    att = CType(acadDwg.Transaction.GetObject(attDBs(0), AcDb.OpenMode.ForRead), AcDb.AttributeReference)
                    subUpdateCalloutTextboxes_AgainstFromblock(MultiplierCombo, att.TextString)
                Else
                    MultiplierCombo.Enabled = False
                    MultiplierCombo.Text = StringTable.GetString247()
                    MultiplierCombo.Width = DescCombo.Width
                End If

            End If
        Next

        ' With no rebar on any block, bend type "0" is shown and no formula note is computed.
        If calloutItems.Count = 0 Then ' hadn't barcallout at all
            isLoaded = True
            UpdateBendType("0")
            ApplyBlocks = True
        Else
            ' One rebar whose DimensionWarnings differs from the GetString15 value is enough to
            ' show the warning.
            For Each rebar As RebarItem In calloutItems
                If rebar.DimensionWarnings <> StringTable.GetString15() Then
                    DescriptionLabel.Text = StringTable.GetString248()
                    Exit For
                End If
            Next

            ' Collects the distinct bending types and loads every dimension of every rebar into
            ' the combo named prefix plus key.
            For Each rebar As RebarItem In calloutItems
                If Not calloutBendingTypes.Contains(rebar.bendingtype) Then
                    calloutBendingTypes.Add(rebar.bendingtype)
                End If

                Dim varies As String = StringTable.GetString249()
                Dim dimValue As Double
                For Each dimKey As String In RebarItem.AllDimensionKeys()

                    dimValue = rebar.Dimension(dimKey)
                    Try
                        ' If no control has that name, the lookup yields Nothing and the update
                        ' throws. The Catch appends the key to varies so the remaining keys still
                        ' load.
                        combo = DirectCast(Controls(StringTable.GetString238() & dimKey), ComboBox)
                        subUpdateCalloutTextboxes_AgainstFromblock(combo, Commons.Length2Text(dimValue, True, True, 1))
                    Catch ex As Exception
                        varies = varies & StringTable.GetString250() & dimKey
                    End Try
                Next
            Next

            ' Collapses each combo: a single gathered value becomes its text with an empty list,
            ' while several values show the varies marker.
            For Each ctrl As Control In Controls
                combo = TryCast(ctrl, ComboBox)
                If combo IsNot Nothing Then
                    subUpdateCalloutTextboxes_UpdateDropdown(combo)
                End If
            Next

            ' A single shared type is displayed. Otherwise a menu item is added and UpdateBendType
            ' receives the GetString15 value, which shows the varies label.
            If calloutBendingTypes.Count = 1 Then
                UpdateBendType(calloutBendingTypes(0))
            Else
                Dim tsItem As ToolStripItem = BendingTypeMenu.Items.Add(StringTable.GetString218())
                BendingTypeMenu.Items.Insert(0, tsItem)
                UpdateBendType(StringTable.GetString15())
            End If

            ' The GetString15 value as the key means no ChangeFrom, only a plain recomputation.
            UpdateFormulaNote(StringTable.GetString15())
            ' Set only now, so TextChanged events raised during loading do not set
            ' ChangedAfterLoad.
            isLoaded = True
            ApplyBlocks = True
        End If

    End Function

    ''' <summary>
    ''' Fixes the label's width so AutoSize wraps the formula and grows it downward. The form then
    ''' grows by the label height plus the Cancel button height, minus the gap from the label top to
    ''' AutoCalRadio. Example: Height 500, label 120, button 30, gap 40 gives 610, which is applied;
    ''' a result of 600 or less leaves the form unchanged.
    ''' </summary>
    Private Sub AdjustFormulaHeight()
        Dim lineTop, grow As Double
        Dim newHeight As Integer
        With FormulaLabel
            Dim labelWidth As Double = .Width
            .MaximumSize = New Size(CInt(labelWidth), 0)
            .MinimumSize = New Size(CInt(labelWidth), 0)
            .AutoSize = True
        End With
        lineTop = 0 - FormulaLabel.Top + AutoCalRadio.Top
        grow = FormulaLabel.Height + CancelButton.Height - lineTop
        newHeight = CInt(Me.Height + grow)
        If newHeight > 600 Then
            Me.Height = newHeight
        End If
    End Sub

    ''' <summary>
    ''' fromKey names the dimension just edited. Mixed values cannot form one rebar, so when
    ''' anything varies the radios are disabled and the labels cleared.
    ''' </summary>
    Private Sub UpdateFormulaNote(Optional fromKey As String = "")
        If AnyVaries() Then
            AutoCalRadio.Enabled = False
            ManualRadio.Enabled = False
            FormulaLabel.Text = StringTable.GetString15()
            TotalLengthLabel.Text = StringTable.GetString15()
            Exit Sub
        End If

        AutoCalRadio.Enabled = True
        ManualRadio.Enabled = True
        Dim rebar As RebarItem = BuildRebarItem()
        ' Only an actual key recalculates the other dimensions from the edited one and validates
        ' them before fixed dimensions are applied.
        If fromKey <> StringTable.GetString15() Then
            rebar.ChangeFrom(fromKey)
            rebar.ValidateDimensions()
        End If
        rebar.ApplyFixedDimensions()
        FormulaLabel.Text = rebar.FormulaNote

        Dim combo As ComboBox
        Dim dimLabel As Label
        Dim dimText As String
        Dim changed As Boolean
        If rebar.hooknotfound Then
            FormulaLabel.Text &= StringTable.GetString251()
        End If
        AdjustFormulaHeight()
        ' The total length label is refreshed only in automatic mode.
        If AutoCalRadio.Checked Then
            If rebar.bendingtype = StringTable.GetString28() Then
                TotalLengthLabel.Text = StringTable.GetString252()
            Else
                TotalLengthLabel.Text = StringTable.GetString253() & Commons.Length2Text(rebar.tlength, True, True, 1)
            End If
        End If

        changed = False
        ' fromKey is reused as the loop variable; the parameter's value is no longer needed after
        ' ChangeFrom. Each computed text is compared with the combo, and a mismatch turns the
        ' matching label red.
        For Each combo In bendingtypeTxs
            fromKey = combo.Name.Substring(2)
            dimLabel = DirectCast(Controls(StringTable.GetString254() & fromKey), Label)
            MainToolTip.SetToolTip(combo, StringTable.GetString15())
            ' For bend type GetString82, keys GetString24 and GetString25 are plain numbers
            ' rounded to one decimal (12.34 gives "12.3") rather than length text. BuildRebarItem
            ' and TxBendValidated follow the same rule.
            If rebar.bendingtype = StringTable.GetString82() AndAlso (fromKey = StringTable.GetString24() Or fromKey = StringTable.GetString25()) Then
                dimText = Math.Round(rebar.Dimension(fromKey), 1).ToString
            Else
                dimText = Commons.Length2Text(rebar.Dimension(fromKey), True, True, 1)
            End If
            If dimText = StringTable.GetString28() Then
                dimText = StringTable.GetString15()
            End If
            If combo.Text <> dimText Then
                dimLabel.ForeColor = Color.Red
                changed = True
            Else
                dimLabel.ForeColor = Color.Black
            End If
            ' Automatic mode overwrites the combo. Manual mode keeps the user's text and shows the
            ' computed value in the tooltip.
            If AutoCalRadio.Checked Then
                combo.Text = dimText
            ElseIf combo.Text <> dimText Then
                MainToolTip.SetToolTip(combo, StringTable.GetString255() + IIf(dimText = StringTable.GetString15(), StringTable.GetString28(), dimText))
            End If
        Next

        If changed Then
            If My.Settings.AutoCalculate Then
                DescriptionLabel.Text = StringTable.GetString256()
            Else
                DescriptionLabel.Text = StringTable.GetString257()
                DescriptionLabel.Text &= StringTable.GetString258()
            End If
        End If
        ' In automatic mode the assignments above raise TextChanged, which sets UserEdited;
        ' clearing it last undoes that.
        UserEdited = False
    End Sub

    ''' <summary>
    ''' Parses every dimension combo as a length, except J and K for bend type GetString82, which
    ''' are read with Val. Callouts are uppercased, checked and written back.
    ''' </summary>
    Private Function BuildRebarItem() As RebarItem
        buildingRebar = True
        Dim dimA As Double = Commons.Text2Length(ComboA.Text)
        Dim dimB As Double = Commons.Text2Length(ComboB.Text)
        Dim dimC As Double = Commons.Text2Length(ComboC.Text)
        Dim dimD As Double = Commons.Text2Length(ComboD.Text)
        Dim dimE As Double = Commons.Text2Length(ComboE.Text)
        Dim dimF As Double = Commons.Text2Length(ComboF.Text)
        Dim dimG As Double = Commons.Text2Length(ComboG.Text)
        Dim dimH As Double = Commons.Text2Length(ComboH.Text)
        Dim dimJ, dimK As Double
        If BendingTypeLabel.Text = StringTable.GetString82() Then
            dimJ = Val(ComboJ.Text)
            dimK = Val(ComboK.Text)
        Else
            dimJ = Commons.Text2Length(ComboJ.Text)
            dimK = Commons.Text2Length(ComboK.Text)
        End If
        Dim dimO As Double = Commons.Text2Length(ComboO.Text)
        Dim dimR As Double = Commons.Text2Length(ComboR.Text)
        Dim bendType As String = BendingTypeLabel.Text
        Dim size1, size2 As Double
        Dim callout1 As String = Callout1Combo.Text.ToUpper
        Dim callout2 As String = Callout2Combo.Text.ToUpper
        Dim flag1 As Boolean
        CheckCallout(callout1, size1, bendType, Callout1Label, Callout1Combo, flag1)
        Dim flag2 As Boolean
        CheckCallout(callout2, size2, bendType, Callout2Label, Callout2Combo, flag2)
        ' Writing the callouts back raises TextChanged, which sets UserEdited again;
        ' UpdateFormulaNote clears it afterwards.
        Callout1Combo.Text = callout1
        Callout2Combo.Text = callout2
        If size1 > 0 Then
            DescOnCalloutsLabel.Text = StringTable.GetString259() & size1.ToString
        ElseIf size2 > 0 Then
            DescOnCalloutsLabel.Text = StringTable.GetString259() & size2.ToString
        Else
            DescOnCalloutsLabel.Text = StringTable.GetString260()
        End If
        ' Both callouts parsed with a different size or flag produce the mismatch text.
        If size1 > 0 And size2 > 0 Then
            If size1 <> size2 OrElse flag1 <> flag2 Then
                DescOnCalloutsLabel.Text = StringTable.GetString261()
            End If
        End If
        ' If callout 1 gives no size, the size and flag of callout 2 are used. Example: size1 = 0
        ' and size2 = 5 give a rebar of size 5.
        If size1 = 0 Then
            size1 = size2
            flag1 = flag2
        End If
        Dim rebar As New RebarItem(size1, bendType, dimA, dimB, dimC, dimD, dimE, dimF, dimG, dimH, dimJ, dimK, dimO, dimR, flag1)
        buildingRebar = False
        Return rebar
    End Function

    ''' <summary>
    ''' May rewrite callout ByRef; ParseCallout fills barSize and calloutFlag. Any exception is
    ''' swallowed, resetting the tooltip and label colour, so bad text never stops the
    ''' recomputation.
    ''' </summary>
    Private Sub CheckCallout(ByRef callout As String, ByRef barSize As Double, bendType As String, calloutLabel As Label, calloutCombo As ComboBox, ByRef calloutFlag As Boolean)
        Dim quantity As Integer
        Dim grade As String = StringTable.GetString15()
        Dim spacing As Double
        Try
            ' A callout equal to the GetString15 value leaves the label colour and tooltip as they
            ' were.
            If callout <> StringTable.GetString15() Then
                ' For bend types other than GetString28, GetString159 is replaced by GetString170
                ' unless GetString170 is already present.
                If bendType <> StringTable.GetString28() And callout.Contains(StringTable.GetString159()) AndAlso Not callout.Contains(StringTable.GetString170()) Then
                    callout = callout.Replace(StringTable.GetString159(), StringTable.GetString170())
                    calloutCombo.Text = callout
                End If
                RebarItem.ParseCallout(callout, barSize, quantity, grade, spacing, calloutFlag, Not isLoaded)
                grade = grade.ToUpper
                If bendType = StringTable.GetString28() And grade.Contains(StringTable.GetString159()) Then
                    MainToolTip.SetToolTip(calloutCombo, StringTable.GetString262() & Commons.RebarCalloutExample(My.Settings.Imperial, Commons.Settings_RebarSymbolCurrent()))
                    calloutLabel.ForeColor = Color.Red
                ElseIf bendType <> StringTable.GetString28() And grade.Contains(StringTable.GetString263()) Then
                    MainToolTip.SetToolTip(calloutCombo, StringTable.GetString264() & Commons.Settings_RebarSymbolCurrent() & StringTable.GetString265())
                    calloutLabel.ForeColor = Color.Red
                Else
                    MainToolTip.SetToolTip(calloutCombo, StringTable.GetString15())
                    calloutLabel.ForeColor = Color.Black
                End If
            End If
        Catch ex As Exception
            MainToolTip.SetToolTip(calloutCombo, StringTable.GetString15())
            calloutLabel.ForeColor = Color.Black
        End Try
    End Sub

    ''' <summary>
    ''' Only the shape, the two callouts and the dimension combos are checked. A varying
    ''' description, barlist, multiplier or scale does not block recalculation.
    ''' </summary>
    Private Function AnyVaries() As Boolean
        If PicVariesLabel.Visible Then
            Return True
        ElseIf IsVaries(Callout1Combo) Then
            Return True
        ElseIf IsVaries(Callout2Combo) Then
            Return True
        Else
            For Each combo As ComboBox In bendingtypeTxs
                If IsVaries(combo) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' value is compared by late binding; every call here passes a String. Items store the raw
    ''' value, so the GetString28 value counts as its own distinct entry in the dropdown check.
    ''' </summary>
    Private Sub subUpdateCalloutTextboxes_AgainstFromblock(combo As ComboBox, value As Object)
        If value = StringTable.GetString28() Then
            If combo Is MultiplierCombo Then
                combo.Text = CStr(value)
            Else
                combo.Text = StringTable.GetString15()
            End If
        Else
            combo.Text = CStr(value)
        End If
        If Not combo.Items.Contains(value) Then
            combo.Items.Add(value)
        End If
    End Sub

    ''' <summary>
    ''' Combos that received no values are left untouched. A single value becomes the text, with
    ''' GetString28 shown as the GetString15 value except on the multiplier.
    ''' </summary>
    Private Sub subUpdateCalloutTextboxes_UpdateDropdown(combo As ComboBox)
        If combo.Items.Count <> 0 Then
            If combo.Items.Count = 1 Then
                combo.Text = CStr(combo.Items(0))
                combo.Items.Clear()
                If combo IsNot MultiplierCombo And combo.Text = StringTable.GetString28() Then
                    combo.Text = StringTable.GetString15()
                    Exit Sub
                End If
            Else
                combo.Items.Insert(0, StringTable.GetString218())
                combo.Text = StringTable.GetString218()
            End If
        End If
    End Sub

    Private Function IsVaries(combo As ComboBox) As Boolean
        Return combo.Text = StringTable.GetString218()
    End Function

    ''' <summary>
    ''' Wraps one block in a new list; the Boolean from ApplyBlocks is discarded.
    ''' </summary>
    Public Sub ApplyBlock(blockRef As AcadBlockReference, ByVal acadDrawing As AcadDrawing)
        blkRefs = New List(Of AcadBlockReference)
        blkRefs.Add(blockRef)
        ApplyBlocks(blkRefs, acadDrawing)
    End Sub

    ''' <summary>
    ''' BendingTypeLabel.Text set here is the bend type that BuildRebarItem and OK read. If the
    ''' image fails to load, the exception is swallowed and the combo colours stay as they were.
    ''' </summary>
    Private Sub UpdateBendType(bendingtype As String)
        AdjustFormulaHeight()
        Dim imagePath As String
        If bendingtype = StringTable.GetString15() OrElse bendingtype.Contains(StringTable.GetString267()) Then
            BendingTypeLabel.Text = StringTable.GetString15()
            PicVariesLabel.Visible = True
            SymbolPicture.Image = SymbolPicture.InitialImage
            For Each combo As ComboBox In bendingtypeTxs
                combo.BackColor = Color.White
            Next
        Else
            PicVariesLabel.Visible = False
            BendingTypeLabel.Text = bendingtype
            imagePath = IO.Path.Combine(dwgDir, StringTable.GetString141(), bendingtype & StringTable.GetString268())
            Try
                SymbolPicture.Load(imagePath)
                For Each combo As ComboBox In bendingtypeTxs
                    ' Combos whose key the shape does not use are shaded light gray.
                    If RebarItem.CheckBendingAvailableDim(bendingtype, combo.Name.Substring(2)) Then
                        combo.BackColor = Color.White
                    Else
                        combo.BackColor = Color.LightGray
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

#Region "Event"

    Private Sub SymbolPicture_Click(sender As Object, e As EventArgs) Handles SymbolPicture.Click, BendingTypeLabel.Click, PicVariesLabel.Click
        Me.BendingTypeMenu.Show(MousePosition)
    End Sub

    ''' <summary>
    ''' Reads the clicked item's property named by GetString266 through late binding and uses it as
    ''' the bend type. Items added without a handler, such as submenu headers and the varies entry,
    ''' never reach this method.
    ''' </summary>
    Private Sub pmnSelected_Clicked(sender As Object, e As EventArgs)
        Dim bendtype As String = CStr(CallByName(sender, StringTable.GetString266(), CallType.Get))
        UpdateBendType(bendtype)
        UpdateFormulaNote(StringTable.GetString15())
    End Sub

    ''' <summary>
    ''' The Visible check skips the radio change made in AddControl before the form is shown.
    ''' Switching to manual mode only saves the setting.
    ''' </summary>
    Private Sub rbAutoCal_CheckedChanged(sender As Object, e As EventArgs) Handles AutoCalRadio.CheckedChanged, ManualRadio.CheckedChanged
        If Me.Visible Then
            My.Settings.AutoCalculate = AutoCalRadio.Checked
            If My.Settings.AutoCalculate Then
                UpdateFormulaNote(StringTable.GetString15())
            End If
        End If
    End Sub

    ''' <summary>
    ''' GetAtts is used with a value to store text in the named attribute, and with Nothing to fetch
    ''' attribute ids. For bend type GetString28, each block's GetString155 attribute receives the
    ''' GetString15 value.
    ''' </summary>
    Private Sub OkButton_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        My.Settings.Save()
        Dim parts As String()
        Dim summary As String = StringTable.GetString15()
        Dim scale As Double
        Dim part, dimKey As String
        Dim combo As ComboBox
        If BendingTypeLabel.Text = StringTable.GetString28() Then
            For Each blkRef In blkRefs
                blkRef.GetAtts(StringTable.GetString155(), StringTable.GetString15())
            Next
        Else
            For Each blkRef In blkRefs
                summary = StringTable.GetString15()
                ' The block's existing GetString155 text, split at commas, supplies the parts that
                ' are kept for varying values.
                parts = CType(acadDwg.Transaction.GetObject(blkRef.GetAtts(StringTable.GetString155(), Nothing)(0), AcDb.OpenMode.ForRead), AcDb.AttributeReference).TextString.Trim.Split(","c)
                ' A single shape starts the summary with GetString171 and the type. A varying
                ' shape keeps the block's own part whose first five characters match GetString269.
                If Not PicVariesLabel.Visible Then
                    summary = StringTable.GetString171() & BendingTypeLabel.Text
                Else
                    For Each part In parts
                        part = part.ToUpper.Trim
                        If part.Length > 5 AndAlso part.Substring(0, 5) = StringTable.GetString269() Then
                            summary = part
                            Exit For
                        End If
                    Next
                End If
                ' A varying dimension copies this block's own existing part that matches the key
                ' and GetString270, so each block keeps its value. Otherwise key "A" with text
                ' "12" appends GetString172, "A", GetString131 and "12".
                For Each combo In bendingtypeTxs
                    dimKey = combo.Name.Substring(2)
                    If combo.Text <> StringTable.GetString15() AndAlso combo.Text <> StringTable.GetString28() Then
                        If IsVaries(combo) Then
                            For Each part In parts
                                part = part.ToUpper.Trim
                                If part Like dimKey & StringTable.GetString270() Then
                                    summary = summary & StringTable.GetString172() & part
                                    Exit For
                                End If
                            Next
                        Else
                            summary = summary & StringTable.GetString172() & dimKey & StringTable.GetString131() & combo.Text.Trim
                        End If
                    End If
                Next
                blkRef.GetAtts(StringTable.GetString155(), summary)
            Next
        End If
        ' Only the last block's summary survives here.
        AttributeSummary = summary

        ' Zero means leave the scale alone. It stays zero when the scale varies or the text is not
        ' numeric; "2.5" rescales every block and becomes LastScale.
        scale = 0
        If Not IsVaries(ScalesCombo) Then
            scale = Val(ScalesCombo.Text)
            If scale <> 0 Then
                LastScale = scale
            End If
        End If

        ' Non-varying values go to every block, while varying fields are skipped so each block
        ' keeps its own value. The callouts are trimmed but the barlist is not.
        For Each blkRef In blkRefs
            If Not IsVaries(Callout1Combo) Then
                blkRef.GetAtts(StringTable.GetString271(), Callout1Combo.Text.Trim)
                Callout1Text = Callout1Combo.Text.Trim
            End If
            If Not IsVaries(Callout2Combo) Then
                blkRef.GetAtts(StringTable.GetString272(), Callout2Combo.Text.Trim)
                Callout2Text = Callout2Combo.Text.Trim
            End If
            If Not IsVaries(BarlistCombo) Then
                blkRef.GetAtts(StringTable.GetString156(), BarlistCombo.Text)
                BarlistText = BarlistCombo.Text
            End If
            If Not IsVaries(DescCombo) Then
                blkRef.GetAtts(StringTable.GetString245(), DescCombo.Text)
            End If
            If Not IsVaries(MultiplierCombo) Then
                blkRef.GetAtts(StringTable.GetString154(), MultiplierCombo.Text)
            End If
            If scale <> 0 Then
                Commons.SetBlockScale(blkRef, scale)
            End If
            ' Callout 1 goes into the first attribute. Callout 2 goes into the second only when
            ' callout 1 varies and the block has a second id.
            Dim attIds As List(Of AcDb.ObjectId) = blkRef.GetAtts(StringTable.GetString273(), Nothing)
            If attIds.Count > 0 Then
                If Not IsVaries(Callout1Combo) Then
                    CType(acadDwg.Transaction.GetObject(attIds(0), AcDb.OpenMode.ForWrite), AcDb.AttributeReference).TextString = Callout1Combo.Text
                ElseIf Not IsVaries(Callout2Combo) AndAlso attIds.Count > 1 Then
                    CType(acadDwg.Transaction.GetObject(attIds(1), AcDb.OpenMode.ForWrite), AcDb.AttributeReference).TextString = Callout2Combo.Text
                End If
            End If
        Next

        ' Set before Close so the caller sees OK.
        DialogResult = DialogResult.OK
        Close()
    End Sub

    ''' <summary>
    ''' Cancel also saves settings so the radio choice persists; no attribute is touched.
    ''' </summary>
    Private Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        My.Settings.Save()
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    ''' <summary>
    ''' Recomputes after leaving a callout combo only if it was edited and no rebar is being built.
    ''' </summary>
    Private Sub TxCalloutValidated(sender As Object, e As EventArgs) Handles Callout1Combo.Validated, Callout2Combo.Validated
        If Not buildingRebar AndAlso UserEdited Then
            UpdateFormulaNote(StringTable.GetString15())
        End If
    End Sub

    ''' <summary>
    ''' Handles every dimension combo through late-bound property and method calls named by
    ''' StringTable entries. It first reassigns the GetString274 property from a chain of two reads
    ''' of that property. The rest runs only when the method named by GetString277, called with
    ''' GetString267 (the value UpdateBendType treats as varying), returns False.
    ''' </summary>
    Private Sub TxBendValidated(sender As Object, e As EventArgs)
        CallByName(sender, StringTable.GetString274(), CallType.Let, CallByName(CallByName(CallByName(sender, StringTable.GetString274(), CallType.Get), StringTable.GetString275(), CallType.Get), StringTable.GetString276(), CallType.Get))
        If Not CBool(CallByName(CallByName(sender, StringTable.GetString274(), CallType.Get), StringTable.GetString277(), CallType.Method, StringTable.GetString267())) Then
            If CallByName(sender, StringTable.GetString274(), CallType.Get) <> StringTable.GetString15() Then
                Try
                    ' The key comes from a method called with argument 2, matching how the other
                    ' handlers cut the key from a control name.
                    Dim dimKey As String = CStr(CallByName(CallByName(sender, StringTable.GetString278(), CallType.Get), StringTable.GetString279(), CallType.Method, 2))
                    Dim value As Double
                    ' Same GetString82 rule as UpdateFormulaNote. Other keys are parsed with ValX
                    ' (metric unless Imperial) and reformatted with Length2Text.
                    If BendingTypeLabel.Text = StringTable.GetString82() AndAlso (dimKey = StringTable.GetString24() Or dimKey = StringTable.GetString25()) Then
                        CallByName(sender, StringTable.GetString266(), CallType.Let, Math.Round(Val(CallByName(sender, StringTable.GetString274(), CallType.Get)), 1).ToString)
                    Else
                        value = Commons.ValX(CStr(CallByName(sender, StringTable.GetString266(), CallType.Get)), Not My.Settings.Imperial)
                        CallByName(sender, StringTable.GetString266(), CallType.Let, Commons.Length2Text(value, True, True, 1))
                    End If
                Catch ex As Exception
                    ' When parsing fails, a message is shown and the text is reformatted from its
                    ' Val number instead.
                    Commons.MessageBoxShow(StringTable.GetString280())
                    CallByName(sender, StringTable.GetString266(), CallType.Let, Commons.Length2Text(Val(CallByName(sender, StringTable.GetString266(), CallType.Get)), True, True, 1))
                End Try
            End If
            If CallByName(sender, StringTable.GetString274(), CallType.Get) = StringTable.GetString28() Then
                CallByName(sender, StringTable.GetString274(), CallType.Let, StringTable.GetString15())
            End If
            ' The edited combo's key is passed on so ChangeFrom knows which dimension moved.
            If UserEdited Then
                Dim controlName As String = CStr(CallByName(sender, StringTable.GetString281(), CallType.Get))
                UpdateFormulaNote(controlName.Substring(2))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only edits to the callouts and description after loading are recorded.
    ''' </summary>
    Private Sub TxBendChanged(sender As Object, e As EventArgs) Handles Callout1Combo.TextChanged, Callout2Combo.TextChanged, DescCombo.TextChanged
        If isLoaded Then
            ChangedAfterLoad = True
        End If
    End Sub

    ''' <summary>
    ''' Shared by the dimension combos and both callout combos.
    ''' </summary>
    Private Sub TxBendTextChanged(sender As Object, e As EventArgs)
        UserEdited = True
    End Sub

    ''' <summary>
    ''' Normalises the text to Val's number unless it is the varies marker: "2x" becomes "2" and
    ''' "abc" becomes "0".
    ''' </summary>
    Private Sub cboMultiScales_Validated(sender As Object, e As EventArgs) Handles MultiplierCombo.Validated, ScalesCombo.Validated
        Dim combo As ComboBox = DirectCast(sender, ComboBox)
        If combo.Text <> StringTable.GetString218() Then
            combo.Text = Val(combo.Text).ToString
        End If
    End Sub

#End Region

End Class
End Namespace
