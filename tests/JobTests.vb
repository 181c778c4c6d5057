Imports System.IO
Imports System.IO.Compression
Imports Microsoft.Win32
Imports Xunit

' One class, so that the tests, which share one registry key and one display, run one at a time.
Public Class JobTests

    ''' <summary>
    ''' xUnit makes a new instance of the class for each test, so each test gets its own fresh
    ''' folder under the temp path.
    ''' </summary>
    Private ReadOnly m_Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName

    ' Writes File1..File3 as the caller does, runs Project.exe with the switch, presses Return on
    ' its message boxes until it ends, and returns the Result it wrote.
    Private Function Run(ByVal switch As String, ByVal file1 As String, Optional ByVal file2 As String = "", Optional ByVal file3 As String = "") As Integer
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Structure\Common")
        key.SetValue("File1", file1)
        key.SetValue("File2", file2)
        key.SetValue("File3", file3)
        ' Result starts at -1, so a run that never writes a Result reads back -1, not the value
        ' left by an earlier test.
        key.SetValue("Result", -1)
        key.Close()
        Dim program As Process = Process.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Project.exe"), switch)
        ' Waits up to 30 seconds in one-second steps, and after each second the program is still
        ' running, sends a Return key press to close whatever message box it shows.
        For i As Integer = 1 To 30
            If program.WaitForExit(1000) Then Exit For
            Process.Start("xdotool", "key Return").WaitForExit()
        Next
        ' A program still running after all 30 tries is killed, so the test reads whatever Result
        ' is in the key at that point.
        If Not program.HasExited Then program.Kill()
        key = Registry.CurrentUser.OpenSubKey("Software\Structure\Common")
        ' GetValue returns an Object, which the assignment converts to the Integer the asserts
        ' compare against.
        Run = key.GetValue("Result")
        key.Close()
    End Function

    ' A file in the test's folder that holds its own name.
    Private Function Make(ByVal name As String) As String
        Make = Path.Combine(m_Dir, name)
        ' The file holds its own name, so Make("a.txt") writes "a.txt" into m_Dir\a.txt and
        ' returns that path.
        File.WriteAllText(Make, name)
    End Function

    ' box.zip with an entry for each name, holding that name.
    Private Function Box(ByVal ParamArray names() As String) As String
        Box = Path.Combine(m_Dir, "box.zip")
        Using zip As ZipArchive = ZipFile.Open(Box, ZipArchiveMode.Create)
            For Each name As String In names
                zip.CreateEntryFromFile(Make(name), name)
                ' The source file is removed, so that a file of that name appearing later in the
                ' folder can only have come from an extraction.
                File.Delete(Path.Combine(m_Dir, name))
            Next
        End Using
    End Function

    ' "name=content" of each entry, in name order.
    Private Function Content(ByVal zipPath As String) As String
        Using zip As ZipArchive = ZipFile.OpenRead(zipPath)
            ' Entries are sorted by name and joined with ";", giving for example
            ' "a.txt=a.txt;b.txt=b.txt".
            Return String.Join(";", zip.Entries.OrderBy(Function(e) e.FullName).Select(Function(e) e.FullName & "=" & New StreamReader(e.Open()).ReadToEnd()))
        End Using
    End Function

    <Fact>
    Public Sub CompressAddsFilesToNewArchive()
        Dim zipPath As String = Path.Combine(m_Dir, "box.zip")
        ' The archive does not exist before the first run, so the first -C must create it and the
        ' second must add to it.
        Assert.Equal(1, Run("-C", zipPath, Make("a.txt")))
        Assert.Equal(1, Run("-C", zipPath, Make("b.txt")))
        Assert.Equal("a.txt=a.txt;b.txt=b.txt", Content(zipPath))
    End Sub

    <Fact>
    Public Sub ExtractWritesEntryToFile3OrArchiveFolder()
        Dim zipPath As String = Box("a.txt", "b.txt")
        Assert.Equal(1, Run("-E", zipPath, "a.txt", Path.Combine(m_Dir, "out.txt")))
        ' With no File3 the entry should land beside the archive in m_Dir, where Box left no b.txt
        ' of its own.
        Assert.Equal(1, Run("-E", zipPath, "b.txt"))
        Assert.Equal("a.txt", File.ReadAllText(Path.Combine(m_Dir, "out.txt")))
        Assert.Equal("b.txt", File.ReadAllText(Path.Combine(m_Dir, "b.txt")))
    End Sub

    <Fact>
    Public Sub DeleteRemovesOnlyTheEntry()
        Dim zipPath As String = Box("a.txt", "b.txt")
        Assert.Equal(1, Run("-D", zipPath, "a.txt"))
        Assert.Equal("b.txt=b.txt", Content(zipPath))
    End Sub

    <Fact>
    Public Sub MoveExtractsToFile3AndRemovesEntry()
        Dim zipPath As String = Box("a.txt", "b.txt")
        Assert.Equal(1, Run("-M", zipPath, "a.txt", Path.Combine(m_Dir, "moved.txt")))
        Assert.Equal("a.txt", File.ReadAllText(Path.Combine(m_Dir, "moved.txt")))
        Assert.Equal("b.txt=b.txt", Content(zipPath))
    End Sub

    <Fact>
    Public Sub RenameStoresEntryUnderFile3AndLeavesNoTempFile()
        Dim zipPath As String = Box("a.txt", "b.txt")
        ' The GUID makes the name unique, so the temp-folder search below can match only files
        ' left by this run.
        Dim newName As String = "c" & Guid.NewGuid().ToString() & ".txt"
        Assert.Equal(1, Run("-R", zipPath, "a.txt", newName))
        Assert.Equal("b.txt=b.txt;" & newName & "=a.txt", Content(zipPath))
        Assert.Empty(Directory.GetFiles(Path.GetTempPath(), "*" & newName))
    End Sub

    <Fact>
    Public Sub File1WithoutZipSuffixGetsIt()
        Dim zipPath As String = Box("a.txt", "b.txt")
        ' File1 is given without ".zip", yet the asserts read box.zip.
        Assert.Equal(1, Run("-D", Path.Combine(m_Dir, "box"), "a.txt"))
        Assert.Equal("b.txt=b.txt", Content(zipPath))
    End Sub

    ''' <summary>
    ''' The cases are an unknown switch, an empty File1, a File1 that is not a zip, a missing entry
    ''' to extract or delete, a missing file to compress, and -M or -R without File3.
    ''' </summary>
    <Theory>
    <InlineData("-X", "box.zip", "a.txt", "")>
    <InlineData("-E", "", "a.txt", "")>
    <InlineData("-E", "notzip.zip", "a.txt", "")>
    <InlineData("-E", "box.zip", "x.txt", "")>
    <InlineData("-D", "box.zip", "x.txt", "")>
    <InlineData("-C", "box.zip", "missing.txt", "")>
    <InlineData("-M", "box.zip", "a.txt", "")>
    <InlineData("-R", "box.zip", "a.txt", "")>
    Public Sub FailedJobWritesResult0AndChangesNothing(ByVal switch As String, ByVal file1 As String, ByVal file2 As String, ByVal file3 As String)
        Box("a.txt")
        Make("notzip.zip")
        ' Each file is recorded as its path followed by its bytes in Base64, so the comparison
        ' catches any file that is added, removed or changed.
        Dim files = Function() Directory.GetFiles(m_Dir).Select(Function(f) f & Convert.ToBase64String(File.ReadAllBytes(f))).ToArray()
        Dim before As String() = files()
        ' An empty File1 is passed as empty rather than joined to m_Dir.
        Assert.Equal(0, Run(switch, If(file1 = "", "", Path.Combine(m_Dir, file1)), file2, file3))
        Assert.Equal(before, files())
    End Sub

End Class
