Namespace Toolbox
''' <summary>
''' A table kept as plain text: one row a line, cells separated by commas. The first line holds the
''' column names and the first cell of every row is that row's key. Keys and names are matched
''' without regard to case.
''' </summary>
Public Class RTable
    Public Header As List(Of String)
    Public Rows As New List(Of List(Of String))
    ''' <summary>
    ''' The file the table was read from and is saved back to.
    ''' </summary>
    Public FilePath As String
    Public Title As String

    ''' <summary>
    ''' source is the table text, or with fromFile the path of the file holding it.
    ''' </summary>
    Public Sub New(ByVal source As String, ByVal fromFile As Boolean)
        If fromFile Then
            FilePath = source
            source = IO.File.ReadAllText(source)
        End If
        Dim lines As String() = source.Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Header = SplitCells(lines(0))
        For Each line As String In lines.Skip(1)
            Rows.Add(SplitCells(line))
        Next
    End Sub

    Private Shared Function SplitCells(ByVal line As String) As List(Of String)
        Return line.Split(","c).Select(Function(cell) cell.Trim).ToList
    End Function

    ''' <summary>
    ''' The cell in the named column of the row with this key. A missing row or column throws.
    ''' </summary>
    Public Function LookUp(ByVal rowKey As String, ByVal column As String) As Object
        Dim index As Integer = Header.FindIndex(Function(name) String.Equals(name, column, StringComparison.OrdinalIgnoreCase))
        If index < 0 Then Throw New KeyNotFoundException(column)
        Return LookUpAt(rowKey, index)
    End Function

    ''' <summary>
    ''' The cell at this column index of the row with this key; index 0 is the key itself.
    ''' </summary>
    Public Function LookUpAt(ByVal rowKey As String, ByVal index As Integer) As Object
        For Each row As List(Of String) In Rows
            If String.Equals(row(0), rowKey, StringComparison.OrdinalIgnoreCase) Then Return row(index)
        Next
        Throw New KeyNotFoundException(rowKey)
    End Function

    Public Sub Save()
        IO.File.WriteAllLines(FilePath, {Header}.Concat(Rows).Select(Function(row) String.Join(", ", row)))
    End Sub
End Class

''' <summary>
''' The window in which EditRTable shows a table for editing; OK copies the grid back into it.
''' </summary>
Friend Class RTableForm
    Inherits Form
    Friend ReadOnly Grid As New DataGridView With {.Dock = DockStyle.Fill}
    Friend WithEvents OkButton As New Button With {.Text = "OK", .Dock = DockStyle.Bottom}
    Private ReadOnly Table As RTable

    Public Sub New(ByVal table As RTable, ByVal note As String)
        Me.Table = table
        Text = table.Title
        Width = 600
        Height = 400
        Controls.Add(Grid)
        Controls.Add(New Label With {.Text = note, .Dock = DockStyle.Top})
        Controls.Add(OkButton)
        AcceptButton = OkButton
        For Each name As String In table.Header
            Grid.Columns.Add(name, name)
        Next
        For Each row As List(Of String) In table.Rows
            Grid.Rows.Add(row.ToArray)
        Next
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        Table.Rows.Clear()
        For Each row As DataGridViewRow In Grid.Rows
            If Not row.IsNewRow Then
                Table.Rows.Add(row.Cells.Cast(Of DataGridViewCell).Select(Function(cell) CStr(If(cell.Value, ""))).ToList)
            End If
        Next
        DialogResult = DialogResult.OK
    End Sub
End Class

Public Module Commons4
    ''' <summary>
    ''' Splits items into groups in their order; each item joins the first group whose first item
    ''' it matches, or starts a new group.
    ''' </summary>
    Public Function Grouping(Of T)(ByVal items As IEnumerable(Of T), ByVal sameGroup As Func(Of T, T, Boolean)) As List(Of List(Of Object))
        Dim groups As New List(Of List(Of Object))
        For Each item As T In items
            Dim group As List(Of Object) = groups.FirstOrDefault(Function(g) sameGroup(CType(g(0), T), item))
            If group Is Nothing Then
                group = New List(Of Object)
                groups.Add(group)
            End If
            group.Add(item)
        Next
        Return groups
    End Function
End Module
End Namespace
