' The console host, standing in for the CAD host's part and no more: AcadHost.exe DRAWING SCRIPT [OUTPUT].
' Script lines: commands by global name; after each, the answers it gets ("select ...", "point ...",
' "cancel"; "click NAME", "check NAME", "tab NAME", "text NAME VALUE", "close"); ";" starts a comment.
Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Namespace AcadHost
Module Program
  Private ReadOnly PromptWords As String() = {"select", "point", "cancel"}, DialogWords As String() = {"click", "check", "tab", "text", "close"}

  <STAThread>
  Function Main(args As String()) As Integer
    If args.Length < 2 Then Console.WriteLine("usage: AcadHost.exe DRAWING SCRIPT [OUTPUT]") : Return 2
    Dim doc As Document
    Try
      doc = AcadStub.HostDrawing.Open(args(0))
    Catch ex As System.Exception
      Console.WriteLine("[error] drawing " & args(0) & ": " & ex.Message) : Return 1
    End Try
    AcadStub.HostDialogs.AutoCloseMessageBoxes()
    Dim apps As New List(Of IExtensionApplication), commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
    For Each dll In {"CyriRa.dll", "RalleVia.dll"}
      Dim path = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, dll)
      If Not File.Exists(path) Then Console.WriteLine("[host] plug-in not found, skipped: " & dll) : Continue For
      Dim types As Type()
      Try
        types = Assembly.LoadFrom(path).GetTypes()
      Catch ex As ReflectionTypeLoadException
        types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        Console.WriteLine("[error] " & dll & ": " & ex.LoaderExceptions(0).Message)
      End Try
      For Each t In types.Where(Function(x) x.IsClass AndAlso Not x.IsAbstract AndAlso GetType(IExtensionApplication).IsAssignableFrom(x))
        Try
          apps.Add(DirectCast(Activator.CreateInstance(t, True), IExtensionApplication))
          apps.Last().Initialize()
        Catch ex As System.Exception
          Console.WriteLine("[error] " & t.FullName & ".Initialize: " & Inner(ex))
        End Try
      Next
      For Each m In types.SelectMany(Function(x) x.GetMethods(BindingFlags.Public Or BindingFlags.Static Or BindingFlags.Instance Or BindingFlags.DeclaredOnly))
        For Each a In m.GetCustomAttributes(Of CommandMethodAttribute)()
          commands(a.GlobalName) = m
        Next
      Next
    Next

    Dim lines = File.ReadAllLines(args(1)).Select(Function(l) l.Trim()).Where(Function(l) l <> "" AndAlso Not l.StartsWith(";")).ToList()
    Dim instances As New Dictionary(Of Type, Object), i = 0
    While i < lines.Count
      Dim name = lines(i), m As MethodInfo = Nothing
      i += 1
      If Kind(name) <> "" Then Queue(name) : Continue While
      While i < lines.Count AndAlso Kind(lines(i)) <> ""
        Queue(lines(i)) : i += 1
      End While
      If Not commands.TryGetValue(name, m) Then
        Console.WriteLine("Unknown command: " & name)
      Else
        Console.WriteLine("Command: " & name)
        Try
          If Not m.IsStatic AndAlso Not instances.ContainsKey(m.DeclaringType) Then instances(m.DeclaringType) = Activator.CreateInstance(m.DeclaringType, True)
          m.Invoke(If(m.IsStatic, Nothing, instances(m.DeclaringType)), Nothing)
        Catch ex As System.Exception
          Console.WriteLine("[error] " & Inner(ex))
        End Try
        Dim tm = doc.Database.TransactionManager
        If tm.TopTransaction IsNot Nothing Then Console.WriteLine("[host] the command left a transaction open: aborted")
        While tm.TopTransaction IsNot Nothing
          tm.TopTransaction.Abort()
        End While
      End If
      If Editor.Answers.Count + Application.DialogAnswers.Count > 0 Then Console.WriteLine("[host] unused answers dropped: " & (Editor.Answers.Count + Application.DialogAnswers.Count))
      Editor.Answers.Clear() : Application.DialogAnswers.Clear()
    End While

    For Each app In apps
      Try
        app.Terminate()
      Catch ex As System.Exception
        Console.WriteLine("[error] Terminate: " & Inner(ex))
      End Try
    Next
    AcadStub.HostDrawing.Save(doc.Database, If(args.Length > 2, args(2), args(0)))
    Return 0
  End Function

  Private Function Kind(line As String) As String
    Dim w = line.Split(" "c)(0).ToLowerInvariant()
    Return If(PromptWords.Contains(w), "prompt", If(DialogWords.Contains(w), "dialog", ""))
  End Function
  Private Sub Queue(line As String)
    If Kind(line) = "prompt" Then Editor.Answers.Enqueue(line) Else Application.DialogAnswers.Enqueue(line)
  End Sub
  Private Function Inner(ex As System.Exception) As String
    While TypeOf ex Is TargetInvocationException AndAlso ex.InnerException IsNot Nothing
      ex = ex.InnerException
    End While
    Return ex.GetType().Name & ": " & ex.Message
  End Function
End Module
End Namespace
