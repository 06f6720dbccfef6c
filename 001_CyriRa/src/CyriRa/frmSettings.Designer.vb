Namespace CyriRa
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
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
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.RebarSymbolILabel = New System.Windows.Forms.Label()
        Me.TableTitleLabel = New System.Windows.Forms.Label()
        Me.RebarSymbolIBox = New System.Windows.Forms.TextBox()
        Me.TableTitleBox = New System.Windows.Forms.TextBox()
        Me.EditHook1TableButton = New System.Windows.Forms.Button()
        Me.LengthLabel = New System.Windows.Forms.Label()
        Me.ExampleLabel = New System.Windows.Forms.Label()
        Me.LengthUnitLabel = New System.Windows.Forms.Label()
        Me.SymbolsGroupBox = New System.Windows.Forms.GroupBox()
        Me.RightImageBox = New System.Windows.Forms.PictureBox()
        Me.RightImageLabel = New System.Windows.Forms.Label()
        Me.EditHook2TableButton = New System.Windows.Forms.Button()
        Me.LeftImageBox = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.UpdateBlocksButton = New System.Windows.Forms.Button()
        Me.MessageToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ImperialRadio = New System.Windows.Forms.RadioButton()
        Me.MetricRadio = New System.Windows.Forms.RadioButton()
        Me.WeightTableButton = New System.Windows.Forms.Button()
        Me.BarListLabel = New System.Windows.Forms.Label()
        Me.BarListExampleBox = New System.Windows.Forms.TextBox()
        Me.TableCell2 = New System.Windows.Forms.TextBox()
        Me.TableCell3 = New System.Windows.Forms.TextBox()
        Me.TableCell4 = New System.Windows.Forms.TextBox()
        Me.TableCell5 = New System.Windows.Forms.TextBox()
        Me.TableCell6 = New System.Windows.Forms.TextBox()
        Me.TableCell7 = New System.Windows.Forms.TextBox()
        Me.TableCell8 = New System.Windows.Forms.TextBox()
        Me.TableCell9 = New System.Windows.Forms.TextBox()
        Me.TableCell10 = New System.Windows.Forms.TextBox()
        Me.TableCell11 = New System.Windows.Forms.TextBox()
        Me.MaxLengthBox = New System.Windows.Forms.TextBox()
        Me.MaxLengthLabel = New System.Windows.Forms.Label()
        Me.MaxLengthUnitLabel = New System.Windows.Forms.Label()
        Me.RebarSymbolMBox = New System.Windows.Forms.TextBox()
        Me.RebarSymbolMLabel = New System.Windows.Forms.Label()
        Me.ShowT0CheckBox = New System.Windows.Forms.CheckBox()
        Me.SymbolsGroupBox.SuspendLayout()
        CType(Me.RightImageBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LeftImageBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.OkButton.Location = New System.Drawing.Point(325, 603)
        Me.OkButton.Name = "cmdOK"
        Me.OkButton.Size = New System.Drawing.Size(100, 33)
        Me.OkButton.TabIndex = 42
        Me.OkButton.Text = "OK"
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(453, 603)
        Me.CancelButton.Name = "cmdCancel"
        Me.CancelButton.Size = New System.Drawing.Size(100, 33)
        Me.CancelButton.TabIndex = 0
        Me.CancelButton.Text = "Cancel"
        Me.CancelButton.UseVisualStyleBackColor = False
        '
        'RebarSymbolILabel
        '
        Me.RebarSymbolILabel.AutoSize = True
        Me.RebarSymbolILabel.Location = New System.Drawing.Point(12, 108)
        Me.RebarSymbolILabel.Name = "Label1"
        Me.RebarSymbolILabel.Size = New System.Drawing.Size(130, 13)
        Me.RebarSymbolILabel.TabIndex = 44
        Me.RebarSymbolILabel.Text = "Rebar Symbol (Imperial):"
        '
        'TableTitleLabel
        '
        Me.TableTitleLabel.AutoSize = True
        Me.TableTitleLabel.Location = New System.Drawing.Point(12, 225)
        Me.TableTitleLabel.Name = "Label2"
        Me.TableTitleLabel.Size = New System.Drawing.Size(92, 13)
        Me.TableTitleLabel.TabIndex = 45
        Me.TableTitleLabel.Text = "Rebar Table Title:"
        '
        'RebarSymbolIBox
        '
        Me.RebarSymbolIBox.Location = New System.Drawing.Point(148, 105)
        Me.RebarSymbolIBox.Name = "txRebarSymbolI"
        Me.RebarSymbolIBox.Size = New System.Drawing.Size(68, 20)
        Me.RebarSymbolIBox.TabIndex = 3
        '
        'TableTitleBox
        '
        Me.TableTitleBox.Location = New System.Drawing.Point(106, 222)
        Me.TableTitleBox.Name = "txRebarTT"
        Me.TableTitleBox.Size = New System.Drawing.Size(185, 20)
        Me.TableTitleBox.TabIndex = 6
        '
        'EditHook1TableButton
        '
        Me.EditHook1TableButton.Location = New System.Drawing.Point(164, 137)
        Me.EditHook1TableButton.Name = "cmdEditHook1Table"
        Me.EditHook1TableButton.Size = New System.Drawing.Size(127, 29)
        Me.EditHook1TableButton.TabIndex = 8
        Me.EditHook1TableButton.Text = "Edit Hook Table"
        Me.EditHook1TableButton.UseVisualStyleBackColor = True
        '
        'LengthLabel
        '
        Me.LengthLabel.Location = New System.Drawing.Point(222, 108)
        Me.LengthLabel.Name = "Label3"
        Me.LengthLabel.Size = New System.Drawing.Size(329, 43)
        Me.LengthLabel.TabIndex = 49
        Me.LengthLabel.Text = "Disabled when Table File (*.RTable) is referred in the script:" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "HookI= 'D:\CAD Library\DWG\@Rebar' " &
    "symbols.RTable :44"
        '
        'ExampleLabel
        '
        Me.ExampleLabel.AutoSize = True
        Me.ExampleLabel.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.ExampleLabel.Location = New System.Drawing.Point(12, 72)
        Me.ExampleLabel.Name = "lbExample"
        Me.ExampleLabel.Size = New System.Drawing.Size(47, 13)
        Me.ExampleLabel.TabIndex = 50
        Me.ExampleLabel.Text = "Example"
        '
        'LengthUnitLabel
        '
        Me.LengthUnitLabel.AutoSize = True
        Me.LengthUnitLabel.Location = New System.Drawing.Point(15, 27)
        Me.LengthUnitLabel.Name = "Label4"
        Me.LengthUnitLabel.Size = New System.Drawing.Size(227, 13)
        Me.LengthUnitLabel.TabIndex = 51
        Me.LengthUnitLabel.Text = "Imperial systems (United States - Inch format):"
        '
        'SymbolsGroupBox
        '
        Me.SymbolsGroupBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SymbolsGroupBox.Controls.Add(Me.RightImageBox)
        Me.SymbolsGroupBox.Controls.Add(Me.RightImageLabel)
        Me.SymbolsGroupBox.Controls.Add(Me.EditHook2TableButton)
        Me.SymbolsGroupBox.Controls.Add(Me.LeftImageBox)
        Me.SymbolsGroupBox.Controls.Add(Me.LengthUnitLabel)
        Me.SymbolsGroupBox.Controls.Add(Me.EditHook1TableButton)
        Me.SymbolsGroupBox.Location = New System.Drawing.Point(12, 318)
        Me.SymbolsGroupBox.Name = "GroupBox1"
        Me.SymbolsGroupBox.Size = New System.Drawing.Size(542, 175)
        Me.SymbolsGroupBox.TabIndex = 8
        Me.SymbolsGroupBox.TabStop = False
        Me.SymbolsGroupBox.Text = "Rebar Symbols Dimension Table"
        '
        'RightImageBox
        '
        Me.RightImageBox.Image = Global.Dialogs.ImageResources.LoadSecondaryBitmap()
        Me.RightImageBox.Location = New System.Drawing.Point(307, 48)
        Me.RightImageBox.Name = "PictureBox3"
        Me.RightImageBox.Size = New System.Drawing.Size(224, 83)
        Me.RightImageBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.RightImageBox.TabIndex = 55
        Me.RightImageBox.TabStop = False
        '
        'RightImageLabel
        '
        Me.RightImageLabel.AutoSize = True
        Me.RightImageLabel.Location = New System.Drawing.Point(304, 27)
        Me.RightImageLabel.Name = "Label5"
        Me.RightImageLabel.Size = New System.Drawing.Size(227, 13)
        Me.RightImageLabel.TabIndex = 54
        Me.RightImageLabel.Text = Global.Localization.StringTable.GetString296()
        '
        'EditHook2TableButton
        '
        Me.EditHook2TableButton.Location = New System.Drawing.Point(404, 137)
        Me.EditHook2TableButton.Name = "cmdEditHook2Table"
        Me.EditHook2TableButton.Size = New System.Drawing.Size(127, 29)
        Me.EditHook2TableButton.TabIndex = 8
        Me.EditHook2TableButton.Text = "Edit Hook Table"
        Me.EditHook2TableButton.UseVisualStyleBackColor = True
        '
        'LeftImageBox
        '
        Me.LeftImageBox.Image = Global.Dialogs.ImageResources.LoadPrimaryBitmap()
        Me.LeftImageBox.Location = New System.Drawing.Point(18, 48)
        Me.LeftImageBox.Name = "PictureBox1"
        Me.LeftImageBox.Size = New System.Drawing.Size(273, 83)
        Me.LeftImageBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.LeftImageBox.TabIndex = 52
        Me.LeftImageBox.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.BackColor = System.Drawing.SystemColors.ControlLight
        Me.PictureBox2.Location = New System.Drawing.Point(-3, 593)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(578, 86)
        Me.PictureBox2.TabIndex = 40
        Me.PictureBox2.TabStop = False
        '
        'UpdateBlocksButton
        '
        Me.UpdateBlocksButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.UpdateBlocksButton.Location = New System.Drawing.Point(12, 543)
        Me.UpdateBlocksButton.Name = "cmdUpdateBlocks"
        Me.UpdateBlocksButton.Size = New System.Drawing.Size(197, 29)
        Me.UpdateBlocksButton.TabIndex = 10
        Me.UpdateBlocksButton.Text = "Update Rebar Weight Table Blocks (*.Blk)"
        Me.MessageToolTip.SetToolTip(Me.UpdateBlocksButton, "Import Rebar WT Table from a Revit Project")
        Me.UpdateBlocksButton.UseVisualStyleBackColor = True
        '
        'ImperialRadio
        '
        Me.ImperialRadio.AutoSize = True
        Me.ImperialRadio.Location = New System.Drawing.Point(15, 12)
        Me.ImperialRadio.Name = "opImperial"
        Me.ImperialRadio.Size = New System.Drawing.Size(306, 17)
        Me.ImperialRadio.TabIndex = 1
        Me.ImperialRadio.TabStop = True
        Me.ImperialRadio.Text = "Imperial systems (United States - Feet and inches format):"
        Me.ImperialRadio.UseVisualStyleBackColor = True
        '
        'MetricRadio
        '
        Me.MetricRadio.AutoSize = True
        Me.MetricRadio.Location = New System.Drawing.Point(15, 35)
        Me.MetricRadio.Name = "opMetric"
        Me.MetricRadio.Size = New System.Drawing.Size(276, 17)
        Me.MetricRadio.TabIndex = 2
        Me.MetricRadio.TabStop = True
        Me.MetricRadio.Text = "All other systems (Europe countries - Milimeters format):"
        Me.MetricRadio.UseVisualStyleBackColor = True
        '
        'WeightTableButton
        '
        Me.WeightTableButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.WeightTableButton.Location = New System.Drawing.Point(12, 508)
        Me.WeightTableButton.Name = "cmdWeightTable"
        Me.WeightTableButton.Size = New System.Drawing.Size(197, 29)
        Me.WeightTableButton.TabIndex = 9
        Me.WeightTableButton.Text = "Edit Length Weight Table"
        Me.WeightTableButton.UseVisualStyleBackColor = True
        '
        'BarListLabel
        '
        Me.BarListLabel.AutoSize = True
        Me.BarListLabel.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.BarListLabel.Location = New System.Drawing.Point(307, 199)
        Me.BarListLabel.Name = "Label6"
        Me.BarListLabel.Size = New System.Drawing.Size(231, 13)
        Me.BarListLabel.TabIndex = 58
        Me.BarListLabel.Text = "Example for All Other Columns and No of Bar Rows:"
        '
        'BarListExampleBox
        '
        Me.BarListExampleBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.BarListExampleBox.Location = New System.Drawing.Point(310, 217)
        Me.BarListExampleBox.Multiline = True
        Me.BarListExampleBox.Name = "txBarListExample"
        Me.BarListExampleBox.ReadOnly = True
        Me.BarListExampleBox.Size = New System.Drawing.Size(236, 24)
        Me.BarListExampleBox.TabIndex = 60
        Me.BarListExampleBox.Text = "Len Err-Err Err-01"
        Me.BarListExampleBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TableCell2
        '
        Me.TableCell2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableCell2.Location = New System.Drawing.Point(310, 240)
        Me.TableCell2.Name = "TextBox2"
        Me.TableCell2.ReadOnly = True
        Me.TableCell2.Size = New System.Drawing.Size(88, 20)
        Me.TableCell2.TabIndex = 61
        Me.TableCell2.Text = "18.25"
        Me.TableCell2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TableCell3
        '
        Me.TableCell3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableCell3.Location = New System.Drawing.Point(396, 240)
        Me.TableCell3.Name = "TextBox3"
        Me.TableCell3.ReadOnly = True
        Me.TableCell3.Size = New System.Drawing.Size(40, 20)
        Me.TableCell3.TabIndex = 62
        Me.TableCell3.Text = "2"
        Me.TableCell3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TableCell4
        '
        Me.TableCell4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableCell4.Location = New System.Drawing.Point(434, 240)
        Me.TableCell4.Name = "TextBox4"
        Me.TableCell4.ReadOnly = True
        Me.TableCell4.Size = New System.Drawing.Size(40, 20)
        Me.TableCell4.TabIndex = 63
        Me.TableCell4.Text = "5"
        Me.TableCell4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TableCell5
        '
        Me.TableCell5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableCell5.Location = New System.Drawing.Point(473, 240)
        Me.TableCell5.Name = "TextBox5"
        Me.TableCell5.ReadOnly = True
        Me.TableCell5.Size = New System.Drawing.Size(40, 20)
        Me.TableCell5.TabIndex = 64
        Me.TableCell5.Text = "101"
        Me.TableCell5.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TableCell6
        '
        Me.TableCell6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableCell6.Location = New System.Drawing.Point(506, 240)
        Me.TableCell6.Name = "TextBox6"
        Me.TableCell6.ReadOnly = True
        Me.TableCell6.Size = New System.Drawing.Size(40, 20)
        Me.TableCell6.TabIndex = 65
        Me.TableCell6.Text = "2.314"
        Me.TableCell6.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TableCell7
        '
        Me.TableCell7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableCell7.Location = New System.Drawing.Point(506, 256)
        Me.TableCell7.Name = "TextBox7"
        Me.TableCell7.ReadOnly = True
        Me.TableCell7.Size = New System.Drawing.Size(40, 20)
        Me.TableCell7.TabIndex = 70
        Me.TableCell7.Text = "-"
        Me.TableCell7.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TableCell8
        '
        Me.TableCell8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableCell8.Location = New System.Drawing.Point(473, 256)
        Me.TableCell8.Name = "TextBox8"
        Me.TableCell8.ReadOnly = True
        Me.TableCell8.Size = New System.Drawing.Size(40, 20)
        Me.TableCell8.TabIndex = 69
        Me.TableCell8.Text = "-"
        Me.TableCell8.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TableCell9
        '
        Me.TableCell9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableCell9.Location = New System.Drawing.Point(434, 256)
        Me.TableCell9.Name = "TextBox9"
        Me.TableCell9.ReadOnly = True
        Me.TableCell9.Size = New System.Drawing.Size(40, 20)
        Me.TableCell9.TabIndex = 68
        Me.TableCell9.Text = "-"
        Me.TableCell9.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TableCell10
        '
        Me.TableCell10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableCell10.Location = New System.Drawing.Point(396, 256)
        Me.TableCell10.Name = "TextBox10"
        Me.TableCell10.ReadOnly = True
        Me.TableCell10.Size = New System.Drawing.Size(40, 20)
        Me.TableCell10.TabIndex = 67
        Me.TableCell10.Text = "-"
        Me.TableCell10.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TableCell11
        '
        Me.TableCell11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TableCell11.Location = New System.Drawing.Point(310, 256)
        Me.TableCell11.Name = "TextBox11"
        Me.TableCell11.ReadOnly = True
        Me.TableCell11.Size = New System.Drawing.Size(88, 20)
        Me.TableCell11.TabIndex = 66
        Me.TableCell11.Text = "-"
        Me.TableCell11.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'MaxLengthBox
        '
        Me.MaxLengthBox.Location = New System.Drawing.Point(110, 169)
        Me.MaxLengthBox.Name = "txMaxLength"
        Me.MaxLengthBox.Size = New System.Drawing.Size(106, 20)
        Me.MaxLengthBox.TabIndex = 5
        '
        'MaxLengthLabel
        '
        Me.MaxLengthLabel.AutoSize = True
        Me.MaxLengthLabel.Location = New System.Drawing.Point(12, 172)
        Me.MaxLengthLabel.Name = "Label7"
        Me.MaxLengthLabel.Size = New System.Drawing.Size(95, 13)
        Me.MaxLengthLabel.TabIndex = 71
        Me.MaxLengthLabel.Text = "Max Rebar Length"
        '
        'MaxLengthUnitLabel
        '
        Me.MaxLengthUnitLabel.AutoSize = True
        Me.MaxLengthUnitLabel.Location = New System.Drawing.Point(222, 172)
        Me.MaxLengthUnitLabel.Name = "Label8"
        Me.MaxLengthUnitLabel.Size = New System.Drawing.Size(329, 13)
        Me.MaxLengthUnitLabel.TabIndex = 73
        Me.MaxLengthUnitLabel.Text = "Gap from last Rebar of Range Line Hook-Over (if more than one Line in row)"
        '
        'RebarSymbolMBox
        '
        Me.RebarSymbolMBox.Location = New System.Drawing.Point(148, 131)
        Me.RebarSymbolMBox.Name = "txRebarSymbolM"
        Me.RebarSymbolMBox.Size = New System.Drawing.Size(68, 20)
        Me.RebarSymbolMBox.TabIndex = 4
        '
        'RebarSymbolMLabel
        '
        Me.RebarSymbolMLabel.AutoSize = True
        Me.RebarSymbolMLabel.Location = New System.Drawing.Point(12, 134)
        Me.RebarSymbolMLabel.Name = "Label10"
        Me.RebarSymbolMLabel.Size = New System.Drawing.Size(123, 13)
        Me.RebarSymbolMLabel.TabIndex = 74
        Me.RebarSymbolMLabel.Text = "Rebar Symbol (Metric):"
        '
        'ShowT0CheckBox
        '
        Me.ShowT0CheckBox.AutoSize = True
        Me.ShowT0CheckBox.Location = New System.Drawing.Point(15, 258)
        Me.ShowT0CheckBox.Name = "chShowT0"
        Me.ShowT0CheckBox.Size = New System.Drawing.Size(187, 17)
        Me.ShowT0CheckBox.TabIndex = 7
        Me.ShowT0CheckBox.Text = "Show Multiple Markes (e.g. Tag: 1-3)"
        Me.ShowT0CheckBox.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(565, 648)
        Me.Controls.Add(Me.ShowT0CheckBox)
        Me.Controls.Add(Me.RebarSymbolMBox)
        Me.Controls.Add(Me.RebarSymbolMLabel)
        Me.Controls.Add(Me.MaxLengthUnitLabel)
        Me.Controls.Add(Me.MaxLengthBox)
        Me.Controls.Add(Me.MaxLengthLabel)
        Me.Controls.Add(Me.TableCell7)
        Me.Controls.Add(Me.TableCell8)
        Me.Controls.Add(Me.TableCell9)
        Me.Controls.Add(Me.TableCell10)
        Me.Controls.Add(Me.TableCell11)
        Me.Controls.Add(Me.TableCell6)
        Me.Controls.Add(Me.TableCell5)
        Me.Controls.Add(Me.TableCell4)
        Me.Controls.Add(Me.TableCell3)
        Me.Controls.Add(Me.TableCell2)
        Me.Controls.Add(Me.BarListExampleBox)
        Me.Controls.Add(Me.BarListLabel)
        Me.Controls.Add(Me.WeightTableButton)
        Me.Controls.Add(Me.MetricRadio)
        Me.Controls.Add(Me.ImperialRadio)
        Me.Controls.Add(Me.UpdateBlocksButton)
        Me.Controls.Add(Me.SymbolsGroupBox)
        Me.Controls.Add(Me.ExampleLabel)
        Me.Controls.Add(Me.LengthLabel)
        Me.Controls.Add(Me.TableTitleBox)
        Me.Controls.Add(Me.RebarSymbolIBox)
        Me.Controls.Add(Me.TableTitleLabel)
        Me.Controls.Add(Me.RebarSymbolILabel)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.PictureBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Rebar Settings"
        Me.SymbolsGroupBox.ResumeLayout(False)
        Me.SymbolsGroupBox.PerformLayout()
        CType(Me.RightImageBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LeftImageBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents RebarSymbolILabel As System.Windows.Forms.Label
    Friend WithEvents TableTitleLabel As System.Windows.Forms.Label
    Friend WithEvents RebarSymbolIBox As System.Windows.Forms.TextBox
    Friend WithEvents TableTitleBox As System.Windows.Forms.TextBox
    Friend WithEvents EditHook1TableButton As System.Windows.Forms.Button
    Friend WithEvents LengthLabel As System.Windows.Forms.Label
    Friend WithEvents ExampleLabel As System.Windows.Forms.Label
    Friend WithEvents LengthUnitLabel As System.Windows.Forms.Label
    Friend WithEvents SymbolsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents RightImageBox As System.Windows.Forms.PictureBox
    Friend WithEvents RightImageLabel As System.Windows.Forms.Label
    Friend WithEvents EditHook2TableButton As System.Windows.Forms.Button
    Friend WithEvents LeftImageBox As System.Windows.Forms.PictureBox
    Friend WithEvents UpdateBlocksButton As System.Windows.Forms.Button
    Friend WithEvents MessageToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ImperialRadio As System.Windows.Forms.RadioButton
    Friend WithEvents MetricRadio As System.Windows.Forms.RadioButton
    Friend WithEvents WeightTableButton As System.Windows.Forms.Button
    Friend WithEvents BarListLabel As System.Windows.Forms.Label
    Friend WithEvents BarListExampleBox As System.Windows.Forms.TextBox
    Friend WithEvents TableCell2 As System.Windows.Forms.TextBox
    Friend WithEvents TableCell3 As System.Windows.Forms.TextBox
    Friend WithEvents TableCell4 As System.Windows.Forms.TextBox
    Friend WithEvents TableCell5 As System.Windows.Forms.TextBox
    Friend WithEvents TableCell6 As System.Windows.Forms.TextBox
    Friend WithEvents TableCell7 As System.Windows.Forms.TextBox
    Friend WithEvents TableCell8 As System.Windows.Forms.TextBox
    Friend WithEvents TableCell9 As System.Windows.Forms.TextBox
    Friend WithEvents TableCell10 As System.Windows.Forms.TextBox
    Friend WithEvents TableCell11 As System.Windows.Forms.TextBox
    Friend WithEvents MaxLengthBox As System.Windows.Forms.TextBox
    Friend WithEvents MaxLengthLabel As System.Windows.Forms.Label
    Friend WithEvents MaxLengthUnitLabel As System.Windows.Forms.Label
    Friend WithEvents RebarSymbolMBox As System.Windows.Forms.TextBox
    Friend WithEvents RebarSymbolMLabel As System.Windows.Forms.Label
    Friend WithEvents ShowT0CheckBox As System.Windows.Forms.CheckBox
End Class
End Namespace
