Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.GraphicsInterface

Imports Toolbox
Imports Localization

Namespace CyriRa
Public Class frmSettings

    Private mImperialOnOpen As Boolean

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#Region "FORM MAIN METHODS"

    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Settings_Imperial Then
            ImperialRadio.Checked = True

        Else
            MetricRadio.Checked = True

        End If
        ' Records the saved unit choice as it was when the form opened.
        mImperialOnOpen = Settings_Imperial
        RebarSymbolIBox.Text = Settings_RebarSymbolI
        RebarSymbolMBox.Text = Settings_RebarSymbolM
        TableTitleBox.Text = Settings_RebarTableTitle
        MaxLengthBox.Text = Length2Text(My.Settings.MaxLength, False, False, 1)
        ShowT0CheckBox.Checked = My.Settings.ShowT0Mark

    End Sub

#End Region

#Region "FORM MISC METHODS"

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles OkButton.Click
        ' The cached tables are cleared after the unit choice is saved, and each edit handler
        ' reloads its table before use.
        Settings_Imperial = ImperialRadio.Checked
        md_Commands.ImperialWeightTable = Nothing
        md_Commands.MetricWeightTable = Nothing
        RebarItem.ImperialHookTable = Nothing
        RebarItem.ImperialStirrupTable = Nothing
        RebarItem.MetricHookTable = Nothing
        RebarItem.MetricStirrupTable = Nothing

        Settings_RebarSymbolI = RebarSymbolIBox.Text
        Settings_RebarSymbolM = RebarSymbolMBox.Text
        Settings_RebarTableTitle = TableTitleBox.Text
        My.Settings.ShowT0Mark = ShowT0CheckBox.Checked

        ' A value of zero or less keeps the previously saved maximum length.
        Dim newMaxLength As Double = Text2Length(MaxLengthBox.Text)
        If newMaxLength > 0 Then
            My.Settings.MaxLength = newMaxLength
        End If

        Settings_Save()


        Dialogs.BendingSettingsForm.Callout1Text = Nothing
        Dialogs.BendingSettingsForm.Callout2Text = Nothing

        Me.DialogResult = DialogResult.OK
        ' Hide rather than Close keeps the form instance alive for reuse. DialogResult is set
        ' first so the caller sees OK.
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Text is trimmed, and only its first character is kept as the symbol. Text matching
    ''' GetString15 or a digit is rejected with a message, and the saved default symbol for that box
    ''' is restored.
    ''' </summary>
    Private Sub cmdOption_Validated(sender As Object, e As EventArgs) Handles RebarSymbolIBox.Validated, RebarSymbolMBox.Validated
        Dim symbolBox As TextBox = DirectCast(sender, TextBox)

        Dim haveChanged As Boolean = False

        With symbolBox
            .Text = .Text.Trim
            If .Text = StringTable.GetString15() Then
                MessageBoxShow(StringTable.GetString339())
                haveChanged = True
                ' Set default value
                If symbolBox Is RebarSymbolIBox Then
                    .Text = My.Settings.RebarSymbolI
                Else
                    .Text = My.Settings.RebarSymbolM
                End If
            Else
                .Text = .Text.Substring(0, 1)
                If IsNumeric(.Text) Then
                    MessageBoxShow(StringTable.GetString340())
                    haveChanged = True
                End If

            End If
            If haveChanged Then
                ' Set default value
                If symbolBox Is RebarSymbolIBox Then
                    .Text = My.Settings.RebarSymbolI
                Else
                    .Text = My.Settings.RebarSymbolM
                End If
            End If
        End With

    End Sub

    Private Sub cmdEditHook1Table_Click(sender As Object, e As EventArgs) Handles EditHook1TableButton.Click
        RebarItem.LoadHookTables()

        ' The table is chosen by the current radio selection, not the saved unit, so edits made
        ' before OK follow the unit on screen.
        If MetricRadio.Checked Then
            EditRTable(RebarItem.MetricHookTable, StringTable.GetString15())
        Else
            EditRTable(RebarItem.ImperialHookTable, StringTable.GetString15())
        End If
    End Sub

    Private Sub cmdEditHook2Table_Click(sender As Object, e As EventArgs) Handles EditHook2TableButton.Click
        RebarItem.LoadStirrupTables()

        If MetricRadio.Checked Then
            EditRTable(RebarItem.MetricStirrupTable, StringTable.GetString15())
        Else
            EditRTable(RebarItem.ImperialStirrupTable, StringTable.GetString15())
        End If
    End Sub

    Private Sub cmdUpdateBlocks_Click(sender As Object, e As EventArgs) Handles UpdateBlocksButton.Click
        Me.Hide()
        UpdateBlocks()
    End Sub

    Private Sub cmdEditWeightTable_Click(sender As Object, e As EventArgs) Handles WeightTableButton.Click
        md_Commands.LoadWeightTables()

        If MetricRadio.Checked Then
            EditRTable(md_Commands.MetricWeightTable, StringTable.GetString15())
        Else
            EditRTable(md_Commands.ImperialWeightTable, StringTable.GetString15())
        End If
    End Sub

    ''' <summary>
    ''' Switching units raises this for both radios. The length conversion runs only for the radio
    ''' that became checked, and symbol text changes skip it.
    ''' </summary>
    Private Sub Unit_Changed(sender As Object, e As EventArgs) Handles ImperialRadio.CheckedChanged, MetricRadio.CheckedChanged, RebarSymbolIBox.TextChanged
        ' Update Rebar Symbols and Text Example

        Dim symbol As String = RebarSymbolIBox.Text
        If symbol = StringTable.GetString15() Then symbol = StringTable.GetString341()

        ' check size

        symbol = symbol.Substring(0, 1)

        ' Update Text
        ExampleLabel.Text = StringTable.GetString342() & RebarCalloutExample(ImperialRadio.Checked, symbol)


        ' Convert WT Table Max Length

        Dim lengthValue As Double = Text2Length(MaxLengthBox.Text)

        ' This uses the saved unit, not the radio. For example, with the saved unit imperial, 480
        ' becomes 12192 (480 × 25.4).
        If My.Settings.Imperial Then
            lengthValue *= 25.4
        End If

        ' The metric branch shows millimetres, and the imperial branch divides by 25.4 to get
        ' inches.
        If sender Is MetricRadio And MetricRadio.Checked Then
            MaxLengthBox.Text = lengthValue.ToString(StringTable.GetString28())

        ElseIf sender Is ImperialRadio And ImperialRadio.Checked Then
            lengthValue /= 25.4
            MaxLengthBox.Text = LengthToArchitecture(lengthValue, False, False, 12, False, False)

        End If
    End Sub

    Private Sub txRebarTT_TextChanged(sender As Object, e As EventArgs) Handles TableTitleBox.TextChanged
        ' Update Rebar Title Example

        BarListExampleBox.Text = TableTitleBox.Text & StringTable.GetString343()
    End Sub

    Private Sub txMaxLength_Validated(sender As Object, e As EventArgs) Handles MaxLengthBox.Validated

        Dim dblValue As Double = Text2Length(MaxLengthBox.Text)

        ' A value of zero or less restores the saved length, and anything else is reformatted.
        If dblValue <= 0 Then
            MessageBoxShow(StringTable.GetString344())
            MaxLengthBox.Text = Length2Text(My.Settings.MaxLength, False, False, 1)

        Else
            MaxLengthBox.Text = Length2Text(dblValue, False, False, 1)

        End If

    End Sub

#End Region

End Class
End Namespace
