Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports CyriRa

''' <summary>
''' Opens drawings written as text lines in the host's drawing format, captures what the editor and
''' message boxes print, and sets the settings the tests rely on.
''' </summary>
Friend Module Fixture
    ''' <summary>
    ''' The add-in folder, where the runner and the plug-ins lie, and its parent, the support folder.
    ''' </summary>
    Friend ReadOnly BinFolder As String = Path.GetDirectoryName(GetType(Commons).Assembly.Location)
    Friend ReadOnly SupportFolder As String = Path.GetDirectoryName(BinFolder)

    ''' <summary>
    ''' A drawing with one rebar callout, handle 20 at scale 2, whose bar line holds 3#5.
    ''' </summary>
    Friend ReadOnly CalloutDrawing As String() = {
        "BLOCK|CALLOUT",
        "ATTDEF|S154|1|0,0|2.5", "ATTDEF|S155||0,-4|2.5", "ATTDEF|S156||0,-8|2.5", "ATTDEF|S158||0,-12|2.5", "ATTDEF|S158||0,-16|2.5",
        "ENDBLOCK",
        "INSERT|20|0|256|CALLOUT|0,0|2|0",
        "ATTRIB|21|S154|1", "ATTRIB|22|S155|old", "ATTRIB|23|S156|list", "ATTRIB|24|S158|3#5", "ATTRIB|25|S158|"}

    ''' <summary>
    ''' Makes the drawing the active document, clears the answer queues and the held messages, and
    ''' sets imperial units with the default symbols.
    ''' </summary>
    Friend Function OpenDrawing(ParamArray lines As String()) As Database
        Dim db As Database = AcadStub.HostDrawing.LoadText(String.Join(vbLf, lines))
        AcadStub.HostDrawing.Open(db)
        Editor.Answers.Clear()
        Application.DialogAnswers.Clear()
        AcadStub.HostDialogs.AutoCloseMessageBoxes()
        JTBW_AutoCAD.Commons1.MessagesHeld = False
        JTBW_AutoCAD.Commons1.HeldMessages.Clear()
        Commons.Settings_Imperial = True
        Commons.Settings_RebarSymbolI = "#"
        Commons.Settings_RebarSymbolM = "N"
        SetSetting("MaxLength", 720.0)
        Return db
    End Function

    ''' <summary>
    ''' Sets one of CyriRa's own settings that Commons does not write.
    ''' </summary>
    Friend Sub SetSetting(name As String, value As Object)
        Dim settingsType As Type = GetType(Commons).Assembly.GetType("My.MySettings")
        Dim settings As Object = settingsType.GetProperty("Default").GetValue(Nothing)
        settingsType.GetProperty(name).SetValue(settings, value)
    End Sub

    ''' <summary>
    ''' What the action prints to the console: editor messages, message boxes and dialog answers.
    ''' </summary>
    Friend Function Capture(action As Action) As String
        Dim previous As TextWriter = Console.Out
        Dim writer As New StringWriter
        Console.SetOut(writer)
        Try
            action()
        Finally
            Console.SetOut(previous)
        End Try
        Return writer.ToString
    End Function

    ''' <summary>
    ''' The object with this handle in the drawing, read in a transaction of its own.
    ''' </summary>
    Friend Function Find(db As Database, hexHandle As String) As DBObject
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Return tr.GetObject(db.GetObjectId(False, New Handle(Convert.ToInt64(hexHandle, 16)), 0), OpenMode.ForRead)
        End Using
    End Function

    ''' <summary>
    ''' The attribute texts of a block reference, by tag.
    ''' </summary>
    Friend Function Attributes(db As Database, hexHandle As String) As Dictionary(Of String, String)
        Dim texts As New Dictionary(Of String, String)
        Using tr As Transaction = db.TransactionManager.StartTransaction()
            Dim blockRef As BlockReference = tr.GetObject(db.GetObjectId(False, New Handle(Convert.ToInt64(hexHandle, 16)), 0), OpenMode.ForRead)
            For Each id As ObjectId In blockRef.AttributeCollection
                Dim att As AttributeReference = tr.GetObject(id, OpenMode.ForRead)
                texts(att.Tag) = att.TextString
            Next
        End Using
        Return texts
    End Function

    ''' <summary>
    ''' An object built without its constructor, for the rules that need only some of its fields.
    ''' </summary>
    Friend Function Bare(Of T)() As T
        Return CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(T)), T)
    End Function

    Friend Sub SetPrivate(target As Object, name As String, value As Object)
        target.GetType.GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).SetValue(target, value)
    End Sub

    Friend Function GetPrivate(target As Object, name As String) As Object
        Return target.GetType.GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(target)
    End Function

    ''' <summary>
    ''' Calls a member that is private to its class.
    ''' </summary>
    Friend Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Dim type As Type = If(TypeOf target Is Type, DirectCast(target, Type), target.GetType)
        Dim method = type.GetMethod(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public)
        Try
            Return method.Invoke(If(TypeOf target Is Type, Nothing, target), args)
        Catch ex As Reflection.TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function
End Module
