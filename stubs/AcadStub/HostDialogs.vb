' Stands in for the CAD host's user: part of the stand-in for the CAD host's API. Drives modal forms from
' queued answers and closes message boxes, so that scripted runs and tests never hang.
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Namespace AcadStub
Public NotInheritable Class HostDialogs
  <ThreadStatic> Private Shared T As Timer, Pending As Boolean
  ''' <summary>Starts, once per thread (the one that shows the dialogs), a timer that runs in its message loops:
  ''' it prints and closes message boxes, else applies the next Application.DialogAnswers entry to the top modal form.</summary>
  Public Shared Sub AutoCloseMessageBoxes()
    If T IsNot Nothing Then Return
    T = New Timer With {.Interval = 100}
    AddHandler T.Tick, AddressOf Tick
    T.Start()
  End Sub
  Private Shared Sub Tick(sender As Object, e As EventArgs)
    Dim forms = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
    ' Mono's message box is a form that keeps its text in a private field.
    Dim box = forms.FirstOrDefault(Function(f) f.GetType().Name = "MessageBoxForm")
    If box IsNot Nothing Then
      Console.WriteLine("[message] " & If(box.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)?.GetValue(box), box.Text).ToString())
      If box.AcceptButton IsNot Nothing Then box.AcceptButton.PerformClick() Else box.Close()
      Return
    End If
    Dim top = forms.LastOrDefault(Function(f) f.Modal)
    If top Is Nothing OrElse Application.DialogAnswers.Count = 0 OrElse Pending Then Return
    ' Mono runs no Tick while one runs, so the answer is posted: what it opens is still handled.
    Dim answer = Application.DialogAnswers.Dequeue()
    Pending = True
    top.BeginInvoke(New Action(Sub()
                   Pending = False
                   Apply(top, answer)
                 End Sub))
  End Sub
  Private Shared Function Member(f As Form, name As String) As Control
    Const B = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly Or BindingFlags.IgnoreCase
    Dim t = f.GetType()
    While t IsNot Nothing
      Dim p = t.GetProperties(B).FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase) AndAlso x.GetIndexParameters().Length = 0)
      Dim v = If(p IsNot Nothing, p.GetValue(f), t.GetField(name, B)?.GetValue(f))
      If v IsNot Nothing OrElse p IsNot Nothing Then Return TryCast(v, Control)
      t = t.BaseType
    End While
    Return Nothing
  End Function
  Private Shared Sub Apply(f As Form, answer As String)
    Console.WriteLine("[dialog] " & answer)
    Dim w = answer.Trim().Split(New Char() {" "c}, 3), verb = w(0).ToLowerInvariant()
    If verb = "close" Then f.DialogResult = DialogResult.Cancel : f.Close() : Return
    Dim c = If(w.Length > 1, Member(f, w(1)), Nothing), done = c IsNot Nothing
    If verb = "click" AndAlso done AndAlso Not (c.Visible AndAlso c.Enabled) Then
      Console.WriteLine("[dialog] not done: " & w(1) & " is hidden or disabled") : Return
    ElseIf verb = "click" AndAlso TypeOf c Is IButtonControl Then
      DirectCast(c, IButtonControl).PerformClick()
    ElseIf verb = "click" AndAlso done Then
      GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {EventArgs.Empty})
    ElseIf verb = "check" AndAlso TypeOf c Is CheckBox Then
      DirectCast(c, CheckBox).Checked = Not DirectCast(c, CheckBox).Checked
    ElseIf verb = "check" AndAlso TypeOf c Is RadioButton Then
      DirectCast(c, RadioButton).Checked = True
    ElseIf verb = "tab" AndAlso TypeOf c Is TabPage AndAlso TypeOf c.Parent Is TabControl Then
      DirectCast(c.Parent, TabControl).SelectedTab = DirectCast(c, TabPage)
    ElseIf verb = "text" AndAlso done Then
      c.Text = If(w.Length > 2, w(2), "")
    Else
      Console.WriteLine("[dialog] not done: no such control or answer")
    End If
  End Sub
End Class
End Namespace
