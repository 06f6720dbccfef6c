Imports App.Resources

Namespace Callbacks
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TieInsertDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TieInsertDialog))
        Me.CancelButton = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.UpdateBlocksButton = New System.Windows.Forms.Button()
        Me.MainTabs = New System.Windows.Forms.TabControl()
        Me.TieTab = New System.Windows.Forms.TabPage()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.ExplanationLabel = New System.Windows.Forms.Label()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.PreviewPicture = New System.Windows.Forms.PictureBox()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.InsertButton = New System.Windows.Forms.Button()
        Me.BlockTab = New System.Windows.Forms.TabPage()
        Me.AllTieCalloutBottomCheck = New System.Windows.Forms.CheckBox()
        Me.BlockPicture = New System.Windows.Forms.PictureBox()
        Me.IntroLabel = New System.Windows.Forms.Label()
        Me.DetailButton = New System.Windows.Forms.Button()
        Me.DraftButton = New System.Windows.Forms.Button()
        Me.MainTabs.SuspendLayout()
        Me.TieTab.SuspendLayout()
        CType(Me.PreviewPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BlockTab.SuspendLayout()
        CType(Me.BlockPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(468, 515)
        Me.CancelButton.Name = LazyStringTable.GetString66()
        Me.CancelButton.Size = New System.Drawing.Size(100, 33)
        Me.CancelButton.TabIndex = 0
        Me.CancelButton.Text = LazyStringTable.GetString67()
        Me.CancelButton.UseVisualStyleBackColor = True
        '
        'UpdateBlocksButton
        '
        Me.UpdateBlocksButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UpdateBlocksButton.Location = New System.Drawing.Point(345, 431)
        Me.UpdateBlocksButton.Name = LazyStringTable.GetString68()
        Me.UpdateBlocksButton.Size = New System.Drawing.Size(204, 33)
        Me.UpdateBlocksButton.TabIndex = 18
        Me.UpdateBlocksButton.Text = LazyStringTable.GetString69()
        Me.ToolTip.SetToolTip(Me.UpdateBlocksButton, LazyStringTable.GetString70())
        Me.UpdateBlocksButton.UseVisualStyleBackColor = True
        '
        'MainTabs
        '
        Me.MainTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MainTabs.Controls.Add(Me.TieTab)
        Me.MainTabs.Controls.Add(Me.BlockTab)
        Me.MainTabs.Location = New System.Drawing.Point(12, 12)
        Me.MainTabs.Name = LazyStringTable.GetString71()
        Me.MainTabs.SelectedIndex = 0
        Me.MainTabs.Size = New System.Drawing.Size(566, 496)
        Me.MainTabs.TabIndex = 16
        '
        'TieTab
        '
        Me.TieTab.Controls.Add(Me.NoteLabel)
        Me.TieTab.Controls.Add(Me.ExplanationLabel)
        Me.TieTab.Controls.Add(Me.WarningLabel)
        Me.TieTab.Controls.Add(Me.PreviewPicture)
        Me.TieTab.Controls.Add(Me.UpdateBlocksButton)
        Me.TieTab.Controls.Add(Me.TitleLabel)
        Me.TieTab.Controls.Add(Me.InsertButton)
        Me.TieTab.Location = New System.Drawing.Point(4, 22)
        Me.TieTab.Name = LazyStringTable.GetString72()
        Me.TieTab.Padding = New System.Windows.Forms.Padding(3)
        Me.TieTab.Size = New System.Drawing.Size(558, 470)
        Me.TieTab.TabIndex = 0
        Me.TieTab.Text = LazyStringTable.GetString73()
        Me.TieTab.UseVisualStyleBackColor = True
        '
        'NoteLabel
        '
        Me.NoteLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.Location = New System.Drawing.Point(14, 410)
        Me.NoteLabel.Name = LazyStringTable.GetString74()
        Me.NoteLabel.Size = New System.Drawing.Size(440, 13)
        Me.NoteLabel.TabIndex = 22
        Me.NoteLabel.Text = LazyStringTable.GetString75()
        '
        'ExplanationLabel
        '
        Me.ExplanationLabel.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.ExplanationLabel.ForeColor = System.Drawing.SystemColors.ButtonFace
        Me.ExplanationLabel.Location = New System.Drawing.Point(291, 189)
        Me.ExplanationLabel.Name = LazyStringTable.GetString76()
        Me.ExplanationLabel.Size = New System.Drawing.Size(181, 37)
        Me.ExplanationLabel.TabIndex = 21
        Me.ExplanationLabel.Text = LazyStringTable.GetString77()
        Me.ExplanationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'WarningLabel
        '
        Me.WarningLabel.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.WarningLabel.ForeColor = System.Drawing.SystemColors.ButtonFace
        Me.WarningLabel.Location = New System.Drawing.Point(34, 196)
        Me.WarningLabel.Name = LazyStringTable.GetString78()
        Me.WarningLabel.Size = New System.Drawing.Size(155, 26)
        Me.WarningLabel.TabIndex = 20
        Me.WarningLabel.Text = LazyStringTable.GetString79()
        Me.WarningLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PreviewPicture
        '
        Me.PreviewPicture.Image = Global.Callbacks.Resources.frmTemplate
        Me.PreviewPicture.Location = New System.Drawing.Point(15, 127)
        Me.PreviewPicture.Name = LazyStringTable.GetString80()
        Me.PreviewPicture.Size = New System.Drawing.Size(534, 135)
        Me.PreviewPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PreviewPicture.TabIndex = 19
        Me.PreviewPicture.TabStop = False
        '
        'TitleLabel
        '
        Me.TitleLabel.AutoSize = True
        Me.TitleLabel.Location = New System.Drawing.Point(15, 14)
        Me.TitleLabel.Name = LazyStringTable.GetString81()
        Me.TitleLabel.Size = New System.Drawing.Size(520, 52)
        Me.TitleLabel.TabIndex = 17
        Me.TitleLabel.Text = LazyStringTable.GetString82()
        '
        'InsertButton
        '
        Me.InsertButton.Location = New System.Drawing.Point(16, 79)
        Me.InsertButton.Name = LazyStringTable.GetString83()
        Me.InsertButton.Size = New System.Drawing.Size(177, 33)
        Me.InsertButton.TabIndex = 16
        Me.InsertButton.Text = LazyStringTable.GetString84()
        Me.InsertButton.UseVisualStyleBackColor = True
        '
        'BlockTab
        '
        Me.BlockTab.Controls.Add(Me.AllTieCalloutBottomCheck)
        Me.BlockTab.Controls.Add(Me.BlockPicture)
        Me.BlockTab.Controls.Add(Me.IntroLabel)
        Me.BlockTab.Controls.Add(Me.DetailButton)
        Me.BlockTab.Controls.Add(Me.DraftButton)
        Me.BlockTab.Location = New System.Drawing.Point(4, 22)
        Me.BlockTab.Name = LazyStringTable.GetString85()
        Me.BlockTab.Padding = New System.Windows.Forms.Padding(3)
        Me.BlockTab.Size = New System.Drawing.Size(558, 470)
        Me.BlockTab.TabIndex = 1
        Me.BlockTab.Text = LazyStringTable.GetString86()
        Me.BlockTab.UseVisualStyleBackColor = True
        '
        'AllTieCalloutBottomCheck
        '
        Me.AllTieCalloutBottomCheck.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AllTieCalloutBottomCheck.AutoSize = True
        Me.AllTieCalloutBottomCheck.Checked = True
        Me.AllTieCalloutBottomCheck.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AllTieCalloutBottomCheck.Location = New System.Drawing.Point(6, 447)
        Me.AllTieCalloutBottomCheck.Name = LazyStringTable.GetString87()
        Me.AllTieCalloutBottomCheck.Size = New System.Drawing.Size(150, 17)
        Me.AllTieCalloutBottomCheck.TabIndex = 18
        Me.AllTieCalloutBottomCheck.Text = LazyStringTable.GetString88()
        Me.AllTieCalloutBottomCheck.UseVisualStyleBackColor = True
        '
        'BlockPicture
        '
        Me.BlockPicture.Image = Global.Callbacks.Resources.InsertTieCallout
        Me.BlockPicture.InitialImage = Global.Callbacks.Resources.InsertTieCallout
        Me.BlockPicture.Location = New System.Drawing.Point(356, 213)
        Me.BlockPicture.Name = LazyStringTable.GetString89()
        Me.BlockPicture.Size = New System.Drawing.Size(190, 86)
        Me.BlockPicture.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.BlockPicture.TabIndex = 17
        Me.BlockPicture.TabStop = False
        '
        'IntroLabel
        '
        Me.IntroLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.IntroLabel.Location = New System.Drawing.Point(12, 11)
        Me.IntroLabel.Name = LazyStringTable.GetString90()
        Me.IntroLabel.Size = New System.Drawing.Size(338, 419)
        Me.IntroLabel.TabIndex = 15
        Me.IntroLabel.Text = resources.GetString(LazyStringTable.GetString91())
        '
        'DetailButton
        '
        Me.DetailButton.Location = New System.Drawing.Point(391, 317)
        Me.DetailButton.Name = LazyStringTable.GetString92()
        Me.DetailButton.Size = New System.Drawing.Size(157, 33)
        Me.DetailButton.TabIndex = 16
        Me.DetailButton.Text = LazyStringTable.GetString93()
        Me.DetailButton.UseVisualStyleBackColor = True
        '
        'DraftButton
        '
        Me.DraftButton.Location = New System.Drawing.Point(390, 118)
        Me.DraftButton.Name = LazyStringTable.GetString94()
        Me.DraftButton.Size = New System.Drawing.Size(157, 33)
        Me.DraftButton.TabIndex = 14
        Me.DraftButton.Text = LazyStringTable.GetString95()
        Me.DraftButton.UseVisualStyleBackColor = True
        '
        'TieInsertDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(580, 556)
        Me.Controls.Add(Me.MainTabs)
        Me.Controls.Add(Me.CancelButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(300, 300)
        Me.Name = LazyStringTable.GetString96()
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = LazyStringTable.GetString97()
        Me.MainTabs.ResumeLayout(False)
        Me.TieTab.ResumeLayout(False)
        Me.TieTab.PerformLayout()
        CType(Me.PreviewPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BlockTab.ResumeLayout(False)
        Me.BlockTab.PerformLayout()
        CType(Me.BlockPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
  Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
  Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
  Friend WithEvents MainTabs As System.Windows.Forms.TabControl
  Friend WithEvents TieTab As System.Windows.Forms.TabPage
  Friend WithEvents ExplanationLabel As System.Windows.Forms.Label
  Friend WithEvents WarningLabel As System.Windows.Forms.Label
  Friend WithEvents PreviewPicture As System.Windows.Forms.PictureBox
  Friend WithEvents UpdateBlocksButton As System.Windows.Forms.Button
  Friend WithEvents TitleLabel As System.Windows.Forms.Label
  Friend WithEvents InsertButton As System.Windows.Forms.Button
  Friend WithEvents BlockTab As System.Windows.Forms.TabPage
  Friend WithEvents BlockPicture As System.Windows.Forms.PictureBox
  Friend WithEvents IntroLabel As System.Windows.Forms.Label
  Friend WithEvents DetailButton As System.Windows.Forms.Button
  Friend WithEvents DraftButton As System.Windows.Forms.Button
  Friend WithEvents NoteLabel As System.Windows.Forms.Label
  Friend WithEvents AllTieCalloutBottomCheck As System.Windows.Forms.CheckBox
End Class
End Namespace
