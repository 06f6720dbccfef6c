' Shows a modal choice dialog whose Draft, Detail and Cancel buttons close it with Yes, No or
' Cancel for the caller to act on. Two other buttons do their own work first and then close with
' Cancel: one updates blocks, and the other inserts a block file at a picked point and explodes
' it. The selected tab and the bottom-callout checkbox are restored on Load and stored on Closing.
Imports App.Resources

Namespace Callbacks
Friend Class TieInsertDialog
  ''' <summary>
  ''' Shared, so the last selected tab carries over to the next instance of the dialog in the same
  ''' session; unlike the checkbox it is not saved to settings.
  ''' </summary>
  Private Shared isTieTab As Boolean = False

  Private Sub DraftButton_Click(sender As System.Object, e As System.EventArgs) Handles DraftButton.Click
    Me.DialogResult = Windows.Forms.DialogResult.Yes
    Me.Close()
  End Sub

  Private Sub DetailButton_Click(sender As System.Object, e As System.EventArgs) Handles DetailButton.Click
    Me.DialogResult = Windows.Forms.DialogResult.No
    Me.Close()
  End Sub


  Private Sub CancelButton_Click(sender As System.Object, e As System.EventArgs) Handles CancelButton.Click
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub UpdateBlocksButton_Click(sender As System.Object, e As System.EventArgs) Handles UpdateBlocksButton.Click
    ' Hidden first so the user can reach the drawing while the work or point prompt runs.
    Me.Hide()
    CyriRa.Commons.UpdateBlocks()
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub InsertButton_Click(sender As System.Object, e As System.EventArgs) Handles InsertButton.Click
    Me.Hide()
    Dim opts As New Autodesk.AutoCAD.EditorInput.PromptPointOptions(LazyStringTable.GetString98())
    Dim pPointRes = JTBW_AutoCAD.Commons1.ThisEditor().GetPoint(opts)
    If pPointRes.Status = Autodesk.AutoCAD.EditorInput.PromptStatus.OK Then
      Dim p = pPointRes.Value
      ' The picked point goes through ToWCS before the insertion uses it.
      p = JTBW_AutoCAD.Commons2.ToWCS(p)
      Dim trans = JTBW_AutoCAD.Commons1.NewTrans(Nothing)
      Using trans
        Dim drawing As New JTBW_AutoCAD.AcadDrawing(JTBW_AutoCAD.Commons1.ThisDatabase(), trans)
        Dim block As New JTBW_AutoCAD.AcadBlock(drawing.CurSpace(Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead), drawing)
        Dim fullpath = CyriRa.Commons.ConvertToFullPath(LazyStringTable.GetString99())
        Try
          ' Inserts at scale 1 and rotation 0; if this throws, the message shows the full path and
          ' the transaction is still committed with nothing added.
          Dim abref = block.InsertBlock(fullpath, p, 1, 0, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead, False)
          Try
            ' Exploding into the owner space and erasing the reference leaves only the block's own
            ' entities; if either step fails the error is ignored and the reference stays.
            abref.ExplodeToOwnerSpace()
            abref.Erase()
          Catch
          End Try
        Catch
          CyriRa.Commons.MessageBoxShow(LazyStringTable.GetString100() & fullpath)
        End Try
        trans.Commit()
      End Using
    End If
    Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

  Private Sub TieInsertDialog_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
    If isTieTab Then
      Me.MainTabs.SelectedTab = Me.TieTab
    Else
      Me.MainTabs.SelectedTab = Me.BlockTab
    End If
    Me.AllTieCalloutBottomCheck.Checked = My.Settings.AllTieCBottom
  End Sub

  Private Sub TieInsertDialog_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
    ' Records whether the tie tab was the one showing, for the next Load.
    isTieTab = (Me.MainTabs.SelectedTab Is Me.TieTab)
    My.Settings.AllTieCBottom = Me.AllTieCalloutBottomCheck.Checked
    My.Settings.Save()
  End Sub
End Class
End Namespace
