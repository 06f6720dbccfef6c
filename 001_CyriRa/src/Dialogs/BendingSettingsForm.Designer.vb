Namespace Dialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BendingSettingsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.SymbolPicture = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.DimLabelC = New System.Windows.Forms.Label()
        Me.DimLabelB = New System.Windows.Forms.Label()
        Me.DimLabelA = New System.Windows.Forms.Label()
        Me.Callout2Label = New System.Windows.Forms.Label()
        Me.Callout1Label = New System.Windows.Forms.Label()
        Me.DimLabelF = New System.Windows.Forms.Label()
        Me.DimLabelE = New System.Windows.Forms.Label()
        Me.DimLabelD = New System.Windows.Forms.Label()
        Me.DimLabelJ = New System.Windows.Forms.Label()
        Me.DimLabelH = New System.Windows.Forms.Label()
        Me.DimLabelG = New System.Windows.Forms.Label()
        Me.DimLabelR = New System.Windows.Forms.Label()
        Me.DimLabelO = New System.Windows.Forms.Label()
        Me.DimLabelK = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.BendingTypeLabel = New System.Windows.Forms.Label()
        Me.BendingTypeMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Callout1Combo = New System.Windows.Forms.ComboBox()
        Me.Callout2Combo = New System.Windows.Forms.ComboBox()
        Me.BarlistCombo = New System.Windows.Forms.ComboBox()
        Me.ComboA = New System.Windows.Forms.ComboBox()
        Me.ComboB = New System.Windows.Forms.ComboBox()
        Me.ComboC = New System.Windows.Forms.ComboBox()
        Me.ComboD = New System.Windows.Forms.ComboBox()
        Me.ComboE = New System.Windows.Forms.ComboBox()
        Me.ComboF = New System.Windows.Forms.ComboBox()
        Me.ComboG = New System.Windows.Forms.ComboBox()
        Me.ComboK = New System.Windows.Forms.ComboBox()
        Me.ComboJ = New System.Windows.Forms.ComboBox()
        Me.ComboH = New System.Windows.Forms.ComboBox()
        Me.ComboR = New System.Windows.Forms.ComboBox()
        Me.ComboO = New System.Windows.Forms.ComboBox()
        Me.PicVariesLabel = New System.Windows.Forms.Label()
        Me.DescOnCalloutsLabel = New System.Windows.Forms.Label()
        Me.AutoCalRadio = New System.Windows.Forms.RadioButton()
        Me.ManualRadio = New System.Windows.Forms.RadioButton()
        Me.FormulaLabel = New System.Windows.Forms.Label()
        Me.MainToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.DescCombo = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.MultiplierCombo = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TotalLengthLabel = New System.Windows.Forms.Label()
        Me.ScalesCombo = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        CType(Me.SymbolPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(491, 476)
        Me.CancelButton.Name = StringTable.GetString173()
        Me.CancelButton.Size = New System.Drawing.Size(100, 33)
        Me.CancelButton.TabIndex = 0
        Me.CancelButton.Text = StringTable.GetString174()
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.OkButton.Location = New System.Drawing.Point(362, 476)
        Me.OkButton.Name = StringTable.GetString175()
        Me.OkButton.Size = New System.Drawing.Size(100, 33)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = StringTable.GetString176()
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'SymbolPicture
        '
        Me.SymbolPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SymbolPicture.ErrorImage = Nothing
        Me.SymbolPicture.InitialImage = Nothing
        Me.SymbolPicture.Location = New System.Drawing.Point(12, 12)
        Me.SymbolPicture.Name = StringTable.GetString177()
        Me.SymbolPicture.Size = New System.Drawing.Size(160, 110)
        Me.SymbolPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.SymbolPicture.TabIndex = 2
        Me.SymbolPicture.TabStop = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(194, 67)
        Me.Label2.Name = StringTable.GetString178()
        Me.Label2.Size = New System.Drawing.Size(42, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = StringTable.GetString179()
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Location = New System.Drawing.Point(12, 259)
        Me.DescriptionLabel.Name = StringTable.GetString180()
        Me.DescriptionLabel.Size = New System.Drawing.Size(262, 59)
        Me.DescriptionLabel.TabIndex = 8
        Me.DescriptionLabel.Text = StringTable.GetString181()
        '
        'DimLabelC
        '
        Me.DimLabelC.AutoSize = True
        Me.DimLabelC.Location = New System.Drawing.Point(10, 199)
        Me.DimLabelC.Name = StringTable.GetString182()
        Me.DimLabelC.Size = New System.Drawing.Size(14, 13)
        Me.DimLabelC.TabIndex = 14
        Me.DimLabelC.Text = StringTable.GetString18()
        '
        'DimLabelB
        '
        Me.DimLabelB.AutoSize = True
        Me.DimLabelB.Location = New System.Drawing.Point(10, 173)
        Me.DimLabelB.Name = StringTable.GetString183()
        Me.DimLabelB.Size = New System.Drawing.Size(14, 13)
        Me.DimLabelB.TabIndex = 12
        Me.DimLabelB.Text = StringTable.GetString17()
        '
        'DimLabelA
        '
        Me.DimLabelA.AutoSize = True
        Me.DimLabelA.Location = New System.Drawing.Point(10, 147)
        Me.DimLabelA.Name = StringTable.GetString184()
        Me.DimLabelA.Size = New System.Drawing.Size(14, 13)
        Me.DimLabelA.TabIndex = 10
        Me.DimLabelA.Text = StringTable.GetString16()
        '
        'Callout2Label
        '
        Me.Callout2Label.AutoSize = True
        Me.Callout2Label.Location = New System.Drawing.Point(194, 41)
        Me.Callout2Label.Name = StringTable.GetString185()
        Me.Callout2Label.Size = New System.Drawing.Size(48, 13)
        Me.Callout2Label.TabIndex = 20
        Me.Callout2Label.Text = StringTable.GetString186()
        Me.MainToolTip.SetToolTip(Me.Callout2Label, StringTable.GetString187())
        '
        'Callout1Label
        '
        Me.Callout1Label.AutoSize = True
        Me.Callout1Label.Location = New System.Drawing.Point(194, 15)
        Me.Callout1Label.Name = StringTable.GetString188()
        Me.Callout1Label.Size = New System.Drawing.Size(48, 13)
        Me.Callout1Label.TabIndex = 18
        Me.Callout1Label.Text = StringTable.GetString189()
        '
        'DimLabelF
        '
        Me.DimLabelF.AutoSize = True
        Me.DimLabelF.Location = New System.Drawing.Point(157, 199)
        Me.DimLabelF.Name = StringTable.GetString190()
        Me.DimLabelF.Size = New System.Drawing.Size(13, 13)
        Me.DimLabelF.TabIndex = 26
        Me.DimLabelF.Text = StringTable.GetString21()
        '
        'DimLabelE
        '
        Me.DimLabelE.AutoSize = True
        Me.DimLabelE.Location = New System.Drawing.Point(157, 173)
        Me.DimLabelE.Name = StringTable.GetString191()
        Me.DimLabelE.Size = New System.Drawing.Size(14, 13)
        Me.DimLabelE.TabIndex = 24
        Me.DimLabelE.Text = StringTable.GetString20()
        '
        'DimLabelD
        '
        Me.DimLabelD.AutoSize = True
        Me.DimLabelD.Location = New System.Drawing.Point(157, 147)
        Me.DimLabelD.Name = StringTable.GetString192()
        Me.DimLabelD.Size = New System.Drawing.Size(15, 13)
        Me.DimLabelD.TabIndex = 22
        Me.DimLabelD.Text = StringTable.GetString19()
        '
        'DimLabelJ
        '
        Me.DimLabelJ.AutoSize = True
        Me.DimLabelJ.Location = New System.Drawing.Point(311, 173)
        Me.DimLabelJ.Name = StringTable.GetString193()
        Me.DimLabelJ.Size = New System.Drawing.Size(12, 13)
        Me.DimLabelJ.TabIndex = 32
        Me.DimLabelJ.Text = StringTable.GetString24()
        '
        'DimLabelH
        '
        Me.DimLabelH.AutoSize = True
        Me.DimLabelH.Location = New System.Drawing.Point(311, 147)
        Me.DimLabelH.Name = StringTable.GetString194()
        Me.DimLabelH.Size = New System.Drawing.Size(15, 13)
        Me.DimLabelH.TabIndex = 30
        Me.DimLabelH.Text = StringTable.GetString23()
        '
        'DimLabelG
        '
        Me.DimLabelG.AutoSize = True
        Me.DimLabelG.Location = New System.Drawing.Point(157, 225)
        Me.DimLabelG.Name = StringTable.GetString195()
        Me.DimLabelG.Size = New System.Drawing.Size(15, 13)
        Me.DimLabelG.TabIndex = 28
        Me.DimLabelG.Text = StringTable.GetString22()
        '
        'DimLabelR
        '
        Me.DimLabelR.AutoSize = True
        Me.DimLabelR.Location = New System.Drawing.Point(455, 173)
        Me.DimLabelR.Name = StringTable.GetString196()
        Me.DimLabelR.Size = New System.Drawing.Size(15, 13)
        Me.DimLabelR.TabIndex = 36
        Me.DimLabelR.Text = StringTable.GetString27()
        '
        'DimLabelO
        '
        Me.DimLabelO.AutoSize = True
        Me.DimLabelO.Location = New System.Drawing.Point(455, 147)
        Me.DimLabelO.Name = StringTable.GetString197()
        Me.DimLabelO.Size = New System.Drawing.Size(15, 13)
        Me.DimLabelO.TabIndex = 34
        Me.DimLabelO.Text = StringTable.GetString26()
        '
        'DimLabelK
        '
        Me.DimLabelK.AutoSize = True
        Me.DimLabelK.Location = New System.Drawing.Point(311, 202)
        Me.DimLabelK.Name = StringTable.GetString198()
        Me.DimLabelK.Size = New System.Drawing.Size(14, 13)
        Me.DimLabelK.TabIndex = 38
        Me.DimLabelK.Text = StringTable.GetString25()
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.PictureBox2.Location = New System.Drawing.Point(-4, 459)
        Me.PictureBox2.Name = StringTable.GetString199()
        Me.PictureBox2.Size = New System.Drawing.Size(608, 72)
        Me.PictureBox2.TabIndex = 39
        Me.PictureBox2.TabStop = False
        '
        'BendingTypeLabel
        '
        Me.BendingTypeLabel.BackColor = System.Drawing.SystemColors.Window
        Me.BendingTypeLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BendingTypeLabel.Location = New System.Drawing.Point(160, 98)
        Me.BendingTypeLabel.Name = StringTable.GetString200()
        Me.BendingTypeLabel.Size = New System.Drawing.Size(27, 25)
        Me.BendingTypeLabel.TabIndex = 40
        Me.BendingTypeLabel.Text = StringTable.GetString43()
        Me.BendingTypeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BendingTypeMenu
        '
        Me.BendingTypeMenu.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.BendingTypeMenu.Name = StringTable.GetString201()
        Me.BendingTypeMenu.Size = New System.Drawing.Size(61, 4)
        '
        'Callout1Combo
        '
        Me.Callout1Combo.FormattingEnabled = True
        Me.Callout1Combo.Location = New System.Drawing.Point(246, 12)
        Me.Callout1Combo.Name = StringTable.GetString202()
        Me.Callout1Combo.Size = New System.Drawing.Size(327, 21)
        Me.Callout1Combo.TabIndex = 41
        Me.MainToolTip.SetToolTip(Me.Callout1Combo, StringTable.GetString189())
        '
        'Callout2Combo
        '
        Me.Callout2Combo.FormattingEnabled = True
        Me.Callout2Combo.Location = New System.Drawing.Point(246, 38)
        Me.Callout2Combo.Name = StringTable.GetString203()
        Me.Callout2Combo.Size = New System.Drawing.Size(327, 21)
        Me.Callout2Combo.TabIndex = 42
        '
        'BarlistCombo
        '
        Me.BarlistCombo.FormattingEnabled = True
        Me.BarlistCombo.Location = New System.Drawing.Point(246, 64)
        Me.BarlistCombo.Name = StringTable.GetString204()
        Me.BarlistCombo.Size = New System.Drawing.Size(327, 21)
        Me.BarlistCombo.TabIndex = 43
        '
        'ComboA
        '
        Me.ComboA.FormattingEnabled = True
        Me.ComboA.Location = New System.Drawing.Point(39, 143)
        Me.ComboA.Name = StringTable.GetString205()
        Me.ComboA.Size = New System.Drawing.Size(96, 21)
        Me.ComboA.TabIndex = 44
        '
        'ComboB
        '
        Me.ComboB.FormattingEnabled = True
        Me.ComboB.Location = New System.Drawing.Point(39, 170)
        Me.ComboB.Name = StringTable.GetString206()
        Me.ComboB.Size = New System.Drawing.Size(96, 21)
        Me.ComboB.TabIndex = 45
        '
        'ComboC
        '
        Me.ComboC.FormattingEnabled = True
        Me.ComboC.Location = New System.Drawing.Point(39, 197)
        Me.ComboC.Name = StringTable.GetString207()
        Me.ComboC.Size = New System.Drawing.Size(96, 21)
        Me.ComboC.TabIndex = 46
        '
        'ComboD
        '
        Me.ComboD.FormattingEnabled = True
        Me.ComboD.Location = New System.Drawing.Point(178, 143)
        Me.ComboD.Name = StringTable.GetString208()
        Me.ComboD.Size = New System.Drawing.Size(96, 21)
        Me.ComboD.TabIndex = 47
        '
        'ComboE
        '
        Me.ComboE.FormattingEnabled = True
        Me.ComboE.Location = New System.Drawing.Point(178, 169)
        Me.ComboE.Name = StringTable.GetString209()
        Me.ComboE.Size = New System.Drawing.Size(96, 21)
        Me.ComboE.TabIndex = 48
        '
        'ComboF
        '
        Me.ComboF.FormattingEnabled = True
        Me.ComboF.Location = New System.Drawing.Point(178, 196)
        Me.ComboF.Name = StringTable.GetString210()
        Me.ComboF.Size = New System.Drawing.Size(96, 21)
        Me.ComboF.TabIndex = 49
        '
        'ComboG
        '
        Me.ComboG.FormattingEnabled = True
        Me.ComboG.Location = New System.Drawing.Point(178, 223)
        Me.ComboG.Name = StringTable.GetString211()
        Me.ComboG.Size = New System.Drawing.Size(96, 21)
        Me.ComboG.TabIndex = 50
        '
        'ComboK
        '
        Me.ComboK.FormattingEnabled = True
        Me.ComboK.Location = New System.Drawing.Point(332, 196)
        Me.ComboK.Name = StringTable.GetString212()
        Me.ComboK.Size = New System.Drawing.Size(96, 21)
        Me.ComboK.TabIndex = 53
        '
        'ComboJ
        '
        Me.ComboJ.FormattingEnabled = True
        Me.ComboJ.Location = New System.Drawing.Point(332, 169)
        Me.ComboJ.Name = StringTable.GetString213()
        Me.ComboJ.Size = New System.Drawing.Size(96, 21)
        Me.ComboJ.TabIndex = 52
        '
        'ComboH
        '
        Me.ComboH.FormattingEnabled = True
        Me.ComboH.Location = New System.Drawing.Point(332, 143)
        Me.ComboH.Name = StringTable.GetString214()
        Me.ComboH.Size = New System.Drawing.Size(96, 21)
        Me.ComboH.TabIndex = 51
        '
        'ComboR
        '
        Me.ComboR.FormattingEnabled = True
        Me.ComboR.Location = New System.Drawing.Point(476, 169)
        Me.ComboR.Name = StringTable.GetString215()
        Me.ComboR.Size = New System.Drawing.Size(96, 21)
        Me.ComboR.TabIndex = 55
        '
        'ComboO
        '
        Me.ComboO.FormattingEnabled = True
        Me.ComboO.Location = New System.Drawing.Point(476, 143)
        Me.ComboO.Name = StringTable.GetString216()
        Me.ComboO.Size = New System.Drawing.Size(96, 21)
        Me.ComboO.TabIndex = 54
        '
        'PicVariesLabel
        '
        Me.PicVariesLabel.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.PicVariesLabel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.PicVariesLabel.Location = New System.Drawing.Point(39, 55)
        Me.PicVariesLabel.Name = StringTable.GetString217()
        Me.PicVariesLabel.Size = New System.Drawing.Size(96, 25)
        Me.PicVariesLabel.TabIndex = 56
        Me.PicVariesLabel.Text = StringTable.GetString218()
        Me.PicVariesLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.PicVariesLabel.Visible = False
        '
        'DescOnCalloutsLabel
        '
        Me.DescOnCalloutsLabel.Location = New System.Drawing.Point(201, 97)
        Me.DescOnCalloutsLabel.Name = StringTable.GetString219()
        Me.DescOnCalloutsLabel.Size = New System.Drawing.Size(390, 34)
        Me.DescOnCalloutsLabel.TabIndex = 57
        Me.DescOnCalloutsLabel.Text = StringTable.GetString181()
        '
        'AutoCalRadio
        '
        Me.AutoCalRadio.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AutoCalRadio.AutoSize = True
        Me.AutoCalRadio.Checked = True
        Me.AutoCalRadio.Location = New System.Drawing.Point(11, 366)
        Me.AutoCalRadio.Name = StringTable.GetString220()
        Me.AutoCalRadio.Size = New System.Drawing.Size(148, 17)
        Me.AutoCalRadio.TabIndex = 58
        Me.AutoCalRadio.TabStop = True
        Me.AutoCalRadio.Text = StringTable.GetString221()
        Me.AutoCalRadio.UseVisualStyleBackColor = True
        '
        'ManualRadio
        '
        Me.ManualRadio.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ManualRadio.AutoSize = True
        Me.ManualRadio.Location = New System.Drawing.Point(159, 366)
        Me.ManualRadio.Name = StringTable.GetString222()
        Me.ManualRadio.Size = New System.Drawing.Size(115, 17)
        Me.ManualRadio.TabIndex = 59
        Me.ManualRadio.TabStop = True
        Me.ManualRadio.Text = StringTable.GetString223()
        Me.ManualRadio.UseVisualStyleBackColor = True
        '
        'FormulaLabel
        '
        Me.FormulaLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FormulaLabel.Location = New System.Drawing.Point(311, 264)
        Me.FormulaLabel.Name = StringTable.GetString224()
        Me.FormulaLabel.Size = New System.Drawing.Size(280, 119)
        Me.FormulaLabel.TabIndex = 60
        Me.FormulaLabel.Text = StringTable.GetString181()
        '
        'DescCombo
        '
        Me.DescCombo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DescCombo.FormattingEnabled = True
        Me.DescCombo.Location = New System.Drawing.Point(78, 399)
        Me.DescCombo.Name = StringTable.GetString225()
        Me.DescCombo.Size = New System.Drawing.Size(487, 21)
        Me.DescCombo.TabIndex = 62
        Me.MainToolTip.SetToolTip(Me.DescCombo, StringTable.GetString189())
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 402)
        Me.Label1.Name = StringTable.GetString228()
        Me.Label1.Size = New System.Drawing.Size(60, 13)
        Me.Label1.TabIndex = 61
        Me.Label1.Text = StringTable.GetString229()
        '
        'MultiplierCombo
        '
        Me.MultiplierCombo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MultiplierCombo.FormattingEnabled = True
        Me.MultiplierCombo.Location = New System.Drawing.Point(78, 426)
        Me.MultiplierCombo.Name = StringTable.GetString226()
        Me.MultiplierCombo.Size = New System.Drawing.Size(94, 21)
        Me.MultiplierCombo.TabIndex = 64
        Me.MainToolTip.SetToolTip(Me.MultiplierCombo, StringTable.GetString189())
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 429)
        Me.Label3.Name = StringTable.GetString230()
        Me.Label3.Size = New System.Drawing.Size(48, 13)
        Me.Label3.TabIndex = 63
        Me.Label3.Text = StringTable.GetString231()
        '
        'TotalLengthLabel
        '
        Me.TotalLengthLabel.Location = New System.Drawing.Point(311, 226)
        Me.TotalLengthLabel.Name = StringTable.GetString232()
        Me.TotalLengthLabel.Size = New System.Drawing.Size(280, 42)
        Me.TotalLengthLabel.TabIndex = 65
        Me.TotalLengthLabel.Text = StringTable.GetString233()
        '
        'ScalesCombo
        '
        Me.ScalesCombo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ScalesCombo.FormattingEnabled = True
        Me.ScalesCombo.Location = New System.Drawing.Point(263, 426)
        Me.ScalesCombo.Name = StringTable.GetString227()
        Me.ScalesCombo.Size = New System.Drawing.Size(94, 21)
        Me.ScalesCombo.TabIndex = 67
        Me.MainToolTip.SetToolTip(Me.ScalesCombo, StringTable.GetString189())
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(192, 429)
        Me.Label4.Name = StringTable.GetString234()
        Me.Label4.Size = New System.Drawing.Size(64, 13)
        Me.Label4.TabIndex = 66
        Me.Label4.Text = StringTable.GetString235()
        '
        'BendingSettingsForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(603, 521)
        Me.Controls.Add(Me.FormulaLabel)
        Me.Controls.Add(Me.ScalesCombo)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TotalLengthLabel)
        Me.Controls.Add(Me.MultiplierCombo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.DescCombo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ManualRadio)
        Me.Controls.Add(Me.AutoCalRadio)
        Me.Controls.Add(Me.DescOnCalloutsLabel)
        Me.Controls.Add(Me.ComboR)
        Me.Controls.Add(Me.ComboO)
        Me.Controls.Add(Me.ComboK)
        Me.Controls.Add(Me.ComboJ)
        Me.Controls.Add(Me.ComboH)
        Me.Controls.Add(Me.ComboG)
        Me.Controls.Add(Me.ComboF)
        Me.Controls.Add(Me.ComboE)
        Me.Controls.Add(Me.ComboD)
        Me.Controls.Add(Me.ComboC)
        Me.Controls.Add(Me.ComboB)
        Me.Controls.Add(Me.ComboA)
        Me.Controls.Add(Me.BarlistCombo)
        Me.Controls.Add(Me.Callout2Combo)
        Me.Controls.Add(Me.Callout1Combo)
        Me.Controls.Add(Me.BendingTypeLabel)
        Me.Controls.Add(Me.DimLabelK)
        Me.Controls.Add(Me.DimLabelR)
        Me.Controls.Add(Me.DimLabelO)
        Me.Controls.Add(Me.DimLabelJ)
        Me.Controls.Add(Me.DimLabelH)
        Me.Controls.Add(Me.DimLabelG)
        Me.Controls.Add(Me.DimLabelF)
        Me.Controls.Add(Me.DimLabelE)
        Me.Controls.Add(Me.DimLabelD)
        Me.Controls.Add(Me.Callout2Label)
        Me.Controls.Add(Me.Callout1Label)
        Me.Controls.Add(Me.DimLabelC)
        Me.Controls.Add(Me.DimLabelB)
        Me.Controls.Add(Me.DimLabelA)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PicVariesLabel)
        Me.Controls.Add(Me.SymbolPicture)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = StringTable.GetString236()
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = StringTable.GetString237()
        CType(Me.SymbolPicture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents SymbolPicture As System.Windows.Forms.PictureBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DimLabelC As System.Windows.Forms.Label
    Friend WithEvents DimLabelB As System.Windows.Forms.Label
    Friend WithEvents DimLabelA As System.Windows.Forms.Label
    Friend WithEvents Callout2Label As System.Windows.Forms.Label
    Friend WithEvents Callout1Label As System.Windows.Forms.Label
    Friend WithEvents DimLabelF As System.Windows.Forms.Label
    Friend WithEvents DimLabelE As System.Windows.Forms.Label
    Friend WithEvents DimLabelD As System.Windows.Forms.Label
    Friend WithEvents DimLabelJ As System.Windows.Forms.Label
    Friend WithEvents DimLabelH As System.Windows.Forms.Label
    Friend WithEvents DimLabelG As System.Windows.Forms.Label
    Friend WithEvents DimLabelR As System.Windows.Forms.Label
    Friend WithEvents DimLabelO As System.Windows.Forms.Label
    Friend WithEvents DimLabelK As System.Windows.Forms.Label
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents BendingTypeLabel As System.Windows.Forms.Label
    Friend WithEvents BendingTypeMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Callout1Combo As System.Windows.Forms.ComboBox
    Friend WithEvents Callout2Combo As System.Windows.Forms.ComboBox
    Friend WithEvents BarlistCombo As System.Windows.Forms.ComboBox
    Friend WithEvents ComboA As System.Windows.Forms.ComboBox
    Friend WithEvents ComboB As System.Windows.Forms.ComboBox
    Friend WithEvents ComboC As System.Windows.Forms.ComboBox
    Friend WithEvents ComboD As System.Windows.Forms.ComboBox
    Friend WithEvents ComboE As System.Windows.Forms.ComboBox
    Friend WithEvents ComboF As System.Windows.Forms.ComboBox
    Friend WithEvents ComboG As System.Windows.Forms.ComboBox
    Friend WithEvents ComboK As System.Windows.Forms.ComboBox
    Friend WithEvents ComboJ As System.Windows.Forms.ComboBox
    Friend WithEvents ComboH As System.Windows.Forms.ComboBox
    Friend WithEvents ComboR As System.Windows.Forms.ComboBox
    Friend WithEvents ComboO As System.Windows.Forms.ComboBox
    Friend WithEvents PicVariesLabel As System.Windows.Forms.Label
    Friend WithEvents DescOnCalloutsLabel As System.Windows.Forms.Label
    Friend WithEvents AutoCalRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ManualRadio As System.Windows.Forms.RadioButton
    Friend WithEvents FormulaLabel As System.Windows.Forms.Label
    Friend WithEvents MainToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents DescCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents MultiplierCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TotalLengthLabel As System.Windows.Forms.Label
    Friend WithEvents ScalesCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
End Namespace
