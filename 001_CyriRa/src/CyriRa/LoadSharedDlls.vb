Imports System.IO
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Namespace CyriRa
Public Class LoadSharedDlls
    'Fill this List object if you want to ship dlls into different folders.
    Public Shared ExtraFolders As New List(Of String)

    ''' <summary>
    ''' Lets a caller pick the domain and the reference assembly; if either is Nothing, the current
    ''' domain and executing assembly are used.
    ''' </summary>
    Shared Sub Patch(ByVal domain As AppDomain, ByVal exe_assembly As Reflection.Assembly) 'this will hook your code into the event
        Dialogs.AssemblyResolver.RegisterResolver(domain, exe_assembly)
    End Sub
End Class
End Namespace

Namespace Dialogs
Module AssemblyResolver
    Private storedAssembly As Reflection.Assembly
    Private patched As Boolean

    ''' <summary>
    ''' Every call replaces the stored assembly, but the handler is attached only on the first call,
    ''' so a different domain passed later gets no handler.
    ''' </summary>
    Public Sub RegisterResolver(Optional ByVal domain As AppDomain = Nothing, Optional ByVal exe_assembly As Reflection.Assembly = Nothing)
        If domain Is Nothing Then domain = AppDomain.CurrentDomain
        If exe_assembly Is Nothing Then exe_assembly = Reflection.Assembly.GetExecutingAssembly
        'Store the executing assembly because otherwise we may not get the right one later.
        storedAssembly = exe_assembly

        If patched = False Then 'only do it once.
            patched = True
            'note that "Handles AppDomain.CurrentDomain.AssemblyResolve" doesn't work, because we're not subscribing at compile time.
            AddHandler domain.AssemblyResolve, AddressOf MyResolveEventHandler
        End If
    End Sub

    Private Function GetProgramFiles() As String
        ' When the folder matches the pattern, as many characters as the GetString3 text has are
        ' cut from the end, and every search under program files uses the shortened folder.
        Dim programfiles As String = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles) 'this will probably sometimes be "C:\Program Files (x86)" in Windows-64
        If programfiles Like Localization.StringTable.GetString2() Then
            programfiles = programfiles.Substring(0, programfiles.Length - (Localization.StringTable.GetString3().Length))
        End If
        Return programfiles
    End Function

    ''' <summary>
    ''' Search order is the add-in folder, then folders from the list file, then the common data
    ''' subfolder, the program files subfolder, a sibling of the add-in folder, an add-in subfolder,
    ''' and finally ExtraFolders. The first existing file wins.
    ''' </summary>
    Private Function MyResolveEventHandler(ByVal sender As Object, ByVal args As ResolveEventArgs) As Reflection.Assembly
        'This handler is called only when the common language runtime tries to bind to the assembly and fails.

        Dim entry_assembly_referenced_assemblies As Reflection.AssemblyName() = storedAssembly.GetReferencedAssemblies

        Dim strTempAssmbPath As String = ""

        ' Keeps only the text before the separator of the full display name, so version, culture
        ' and key are ignored when matching files. A simple name without the separator is kept whole.
        Dim AssemblyName As String = args.Name.Split({Localization.StringTable.GetString4()}, StringSplitOptions.None)(0)

        'some quick checks...
        If AssemblyName.EndsWith(Localization.StringTable.GetString5()) Then
            ' Returning Nothing tells the runtime this handler does not supply the assembly.
            Return Nothing
        End If
        If AssemblyName.EndsWith(Localization.StringTable.GetString6()) Then
            Return Nothing
        End If

        'big question: where is the assembly? Let's search... We have a list of possible locations where it just might be.
        'it might be next to the stored assembly, by default the dll which is running us (probably is, in deployment)
        Dim executingAssemblyPath As String = Path.GetDirectoryName(storedAssembly.Location)

        'it might be in the common ApplicationData
        Dim applicationDataCommon = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        'by default this is equal to "C:\ProgramData"

        Dim applicationDataRoaming As String
        'it might be under the program files folder
        Dim programFiles As String = GetProgramFiles()

        'or under the user's roaming ApplicationData
        applicationDataRoaming = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

        'now let's start looking.
        strTempAssmbPath = Path.Combine(executingAssemblyPath, AssemblyName & Localization.StringTable.GetString7())
        'this first check is for speed (avoids heavy code below).
        If Not System.IO.File.Exists(strTempAssmbPath) Then
            'ok, so we didn't find it in the executing assembly's folder. Next!
            Dim foundInTxt As String = Path.Combine(executingAssemblyPath, Localization.StringTable.GetString8())  'this file will contain a list of folders to look in
            If System.IO.File.Exists(foundInTxt) Then
                Try
                    ' Any error opening or reading the list file is swallowed, and the search goes
                    ' on with the fixed locations.
                    Using stream As New IO.FileStream(foundInTxt, IO.FileMode.Open, IO.FileAccess.Read), reader As New IO.StreamReader(stream)
                        Dim possiblePaths As List(Of String) = New List(Of String)
                        Do Until reader.EndOfStream 'iterate through the list of possible paths and try to find the assembly in some other location listed.
                            Dim candidatePath As String = reader.ReadLine.Trim
                            ' The line is lowercased before the placeholders are replaced, so
                            ' placeholders only match in lower case; the substituted folders keep
                            ' their own casing.
                            candidatePath = candidatePath.ToLower 'avoid tedious happy casing careless mistakes.
                            candidatePath = candidatePath.Replace(Localization.StringTable.GetString9(), applicationDataCommon)
                            candidatePath = candidatePath.Replace(Localization.StringTable.GetString10(), programFiles)
                            candidatePath = candidatePath.Replace(Localization.StringTable.GetString11(), applicationDataRoaming)
                            Try
                                If System.IO.Directory.Exists(candidatePath) Then
                                    ' If no listed folder holds the file, this keeps the last
                                    ' candidate, which fails the existence check below and falls
                                    ' through.
                                    strTempAssmbPath = Path.Combine(candidatePath, AssemblyName & Localization.StringTable.GetString7()) 'finally check if the assembly is physically present in one of the listed directories.
                                    If System.IO.File.Exists(strTempAssmbPath) Then
                                        'if it is, then we're done, and the checks below will be skipped
                                        Exit Do
                                    End If
                                End If
                            Catch
                                'ignore any errors
                            End Try
                        Loop
                    End Using
                Catch ex As Exception
                End Try
            End If
        End If
        'next, try a subfolder of the common ApplicationData folder
        If Not System.IO.File.Exists(strTempAssmbPath) Then
            ' Each fallback runs only while no file has been found, so the order sets priority.
            strTempAssmbPath = Path.Combine(applicationDataCommon, Localization.StringTable.GetString12(), Localization.StringTable.GetString13(), AssemblyName & Localization.StringTable.GetString7())
        End If
        'next, try the same subfolder of the program files folder
        If Not System.IO.File.Exists(strTempAssmbPath) Then
            strTempAssmbPath = Path.Combine(GetProgramFiles, Localization.StringTable.GetString12(), Localization.StringTable.GetString13(), AssemblyName & Localization.StringTable.GetString7())
        End If
        'next, try a subfolder of the parent of the executing assembly's folder
        If Not System.IO.File.Exists(strTempAssmbPath) Then
            strTempAssmbPath = Path.Combine(Path.GetDirectoryName(executingAssemblyPath), Localization.StringTable.GetString13(), AssemblyName & Localization.StringTable.GetString7())
        End If
        'or perhaps in a subfolder of the executing assembly's folder
        If Not System.IO.File.Exists(strTempAssmbPath) Then
            strTempAssmbPath = Path.Combine(executingAssemblyPath, Localization.StringTable.GetString13(), AssemblyName & Localization.StringTable.GetString7())
        End If
        'MAYBE it's in one of the extra folders?
        If Not System.IO.File.Exists(strTempAssmbPath) Then
            ' If ExtraFolders is empty, the last fallback path stays and simply fails the final
            ' check.
            For Each extraFolder In CyriRa.LoadSharedDlls.ExtraFolders
                strTempAssmbPath = Path.Combine(extraFolder, AssemblyName & Localization.StringTable.GetString7())
                If File.Exists(strTempAssmbPath) Then Exit For
            Next
        End If
        'okay, we tried...
        If System.IO.File.Exists(strTempAssmbPath) Then
            ' The load uses the load-from context at the found path.
            Return Reflection.Assembly.LoadFrom(strTempAssmbPath)
        Else
            Return Nothing
        End If

    End Function
End Module
End Namespace
