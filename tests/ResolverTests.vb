Imports System.IO
Imports Localization
Imports Xunit

''' <summary>
''' The shared-DLL resolver: where it looks for an assembly that failed to load, and in which order.
''' </summary>
Public Class ResolverTests
    Implements IDisposable

    Private ReadOnly Folder1 As String = Path.Combine(Path.GetTempPath(), "resolver1" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Folder2 As String = Path.Combine(Path.GetTempPath(), "resolver2" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Created As New List(Of String)

    Public Sub New()
        Directory.CreateDirectory(Folder1)
        Directory.CreateDirectory(Folder2)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CyriRa.LoadSharedDlls.ExtraFolders.Clear()
        For Each file As String In Created
            IO.File.Delete(file)
        Next
        Directory.Delete(Folder1, True)
        Directory.Delete(Folder2, True)
    End Sub

    ''' <summary>
    ''' Places a copy of a known assembly under the file name the resolver builds for "Shared".
    ''' </summary>
    Private Sub Place(folder As String, assemblyFile As String, Optional baseName As String = "Shared")
        Dim target As String = Path.Combine(folder, baseName & StringTable.GetString7())
        File.Copy(Path.Combine(BinFolder, assemblyFile), target)
        If folder = BinFolder Then Created.Add(target)
    End Sub

    Private Function Resolve(Optional baseName As String = "Shared", Optional details As String = "Version=1.0.0.0") As Reflection.Assembly
        Dim resolver As Type = GetType(CyriRa.LoadSharedDlls).Assembly.GetType("Dialogs.AssemblyResolver")
        CallPrivate(resolver, "RegisterResolver", Nothing, Nothing)
        Return CallPrivate(resolver, "MyResolveEventHandler", Nothing, New ResolveEventArgs(baseName & If(details Is Nothing, "", StringTable.GetString4() & details)))
    End Function

    <Fact>
    Public Sub ResolvesFromExtraFoldersWhenNothingComesFirst()
        Place(Folder1, "LicenceStub.dll")
        CyriRa.LoadSharedDlls.ExtraFolders.Add(Folder2)
        CyriRa.LoadSharedDlls.ExtraFolders.Add(Folder1)
        Assert.Equal("LicenceStub", Resolve().GetName.Name)
        Assert.Null(Resolve("Missing"))
        ' A simple name, with no separator and nothing after it, is looked up whole.
        Assert.Equal("LicenceStub", Resolve(details:=Nothing).GetName.Name)
    End Sub

    <Fact>
    Public Sub AddinFolderComesBeforeListedAndExtraFolders()
        Place(BinFolder, "AcadHost.exe")
        Place(Folder1, "LicenceStub.dll")
        CyriRa.LoadSharedDlls.ExtraFolders.Add(Folder1)
        Assert.Equal("AcadHost", Resolve().GetName.Name)
    End Sub

    <Fact>
    Public Sub ListFileFoldersComeBeforeExtraFolders()
        Dim listFile As String = Path.Combine(BinFolder, StringTable.GetString8())
        File.WriteAllLines(listFile, {Path.Combine(Folder2, "absent"), Folder1})
        Created.Add(listFile)
        Place(Folder1, "AcadHost.exe")
        Place(Folder2, "LicenceStub.dll")
        CyriRa.LoadSharedDlls.ExtraFolders.Add(Folder2)
        Assert.Equal("AcadHost", Resolve().GetName.Name)
    End Sub

    <Fact>
    Public Sub NamesWithTheSkippedEndingsAreNotResolved()
        Place(Folder1, "LicenceStub.dll", "Shared" & StringTable.GetString5())
        Place(Folder1, "LicenceStub.dll", "Shared" & StringTable.GetString6())
        CyriRa.LoadSharedDlls.ExtraFolders.Add(Folder1)
        Assert.Null(Resolve("Shared" & StringTable.GetString5()))
        Assert.Null(Resolve("Shared" & StringTable.GetString6()))
    End Sub
End Class
