Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports ThisApplication = Autodesk.AutoCAD.ApplicationServices.Application

Namespace JTBW_AutoCAD
''' <summary>
''' The active document, transactions and the held message boxes of a batch.
''' </summary>
Public Module Commons1
    ''' <summary>
    ''' While True, CyriRa.Commons.MessageBoxShow keeps its texts in HeldMessages instead of
    ''' showing them.
    ''' </summary>
    Friend MessagesHeld As Boolean
    Friend HeldMessages As New List(Of String)

    Public Function ThisEditor() As Editor
        Return ThisApplication.DocumentManager.MdiActiveDocument.Editor
    End Function

    Public Function ThisDatabase() As Database
        Return ThisApplication.DocumentManager.MdiActiveDocument.Database
    End Function

    ''' <summary>
    ''' Starts a transaction on db, or on the active drawing when db is Nothing.
    ''' </summary>
    Public Function NewTrans(ByVal db As Database) As Transaction
        If db Is Nothing Then db = ThisDatabase()
        Return db.TransactionManager.StartTransaction()
    End Function

    Public Function ThisFileName(ByVal db As Database) As String
        Return IO.Path.GetFileName(db.Filename)
    End Function

    Public Sub MessageBoxSuppress()
        MessagesHeld = True
    End Sub

    ''' <summary>
    ''' Ends holding and shows every held text in one message box with this title.
    ''' </summary>
    Public Sub MessageboxRelease(ByVal title As String)
        MessagesHeld = False
        If HeldMessages.Count > 0 Then
            MessageBox.Show(String.Join(vbLf, HeldMessages), title)
            HeldMessages.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Adds to filter the conditions that select references of the named block.
    ''' </summary>
    Public Function CreateSelectBlockFilter(ByVal blockName As String, ByVal filter As TypedValue(), ByVal drawing As AcadDrawing) As TypedValue()
        Return filter.Concat({New TypedValue(CInt(DxfCode.Start), "INSERT"), New TypedValue(CInt(DxfCode.BlockName), blockName)}).ToArray
    End Function
End Module

''' <summary>
''' Handles and coordinate systems.
''' </summary>
Public Module Commons2
    ''' <summary>
    ''' The id of the object with this handle, or the null id when the drawing has none.
    ''' </summary>
    Public Function Handent(ByVal objHandle As Handle, ByVal drawing As AcadDrawing) As ObjectId
        Return drawing.Database.GetObjectId(False, objHandle, 0)
    End Function

    Public Function ToUCS(ByVal point As Point3d) As Point3d
        Return point.TransformBy(ThisEditor().CurrentUserCoordinateSystem.Inverse())
    End Function

    Public Function ToWCS(ByVal point As Point3d) As Point3d
        Return point.TransformBy(ThisEditor().CurrentUserCoordinateSystem)
    End Function
End Module

''' <summary>
''' A small progress window with a cancel button.
''' </summary>
Public Class ProgressionBarX
    Public ReadOnly DisplayForm As New Form With {.Width = 340, .Height = 110, .Text = "Progress", .FormBorderStyle = FormBorderStyle.FixedToolWindow, .StartPosition = FormStartPosition.CenterScreen}
    Private ReadOnly Caption As New Label With {.Left = 10, .Top = 8, .Width = 310}
    Private ReadOnly Bar As New ProgressBar With {.Left = 10, .Top = 34, .Width = 220}
    Private WithEvents CancelButton As New Button With {.Left = 240, .Top = 32, .Text = "Cancel"}
    Public CancelClicked As Boolean

    Public Sub New(ByVal owner As Form)
        DisplayForm.Owner = owner
        DisplayForm.Controls.AddRange({Caption, Bar, CancelButton})
    End Sub

    ''' <summary>
    ''' Shows the text and the percentage done, clamped to 0..100, and lets the window respond.
    ''' </summary>
    Public Sub Running(ByVal text As String, ByVal percent As Integer)
        Caption.Text = text
        Bar.Value = Math.Max(0, Math.Min(100, percent))
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CancelButton.Click
        CancelClicked = True
    End Sub

    Public Sub Close()
        DisplayForm.Close()
    End Sub
End Class
End Namespace
