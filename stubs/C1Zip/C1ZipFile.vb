' Stand-in for the commercial zip component that MainMod was written against, which no package
' registry serves: only the members MainMod calls. The zip work is done by System.IO.Compression,
' and every change is written to the archive file at once.
Imports System.IO
Imports System.IO.Compression

Public Class C1ZipFile

    Private m_Entries As ZipEntries

    ' A file that exists must be a zip archive; one that does not yet is an empty archive, made
    ' on disk by the first Add.
    Public Sub Open(ByVal fileName As String)
        If File.Exists(fileName) Then ZipFile.OpenRead(fileName).Dispose()
        m_Entries = New ZipEntries(fileName)
    End Sub

    Public ReadOnly Property Entries() As ZipEntries
        Get
            Return m_Entries
        End Get
    End Property

End Class

Public Class ZipEntries

    Private ReadOnly m_FileName As String

    Friend Sub New(ByVal fileName As String)
        m_FileName = fileName
    End Sub

    Public Function Contains(ByVal name As String) As Boolean
        If Not File.Exists(m_FileName) Then Return False
        Using zip As ZipArchive = ZipFile.OpenRead(m_FileName)
            Return zip.GetEntry(name) IsNot Nothing
        End Using
    End Function

    ' Stores the file under its name alone, the part after the last / or \, replacing an entry
    ' of that name.
    Public Sub Add(ByVal fileName As String)
        Dim name As String = fileName.Substring(fileName.LastIndexOfAny(New Char() {"/"c, "\"c}) + 1)
        Using zip As ZipArchive = ZipFile.Open(m_FileName, ZipArchiveMode.Update)
            If zip.GetEntry(name) IsNot Nothing Then zip.GetEntry(name).Delete()
            zip.CreateEntryFromFile(fileName, name)
        End Using
    End Sub

    Public Sub Remove(ByVal name As String)
        Using zip As ZipArchive = ZipFile.Open(m_FileName, ZipArchiveMode.Update)
            zip.GetEntry(name).Delete()
        End Using
    End Sub

    ' Writes the entry into the archive's own folder under the entry's name.
    Public Sub Extract(ByVal name As String)
        Extract(name, Path.Combine(Path.GetDirectoryName(Path.GetFullPath(m_FileName)), name))
    End Sub

    Public Sub Extract(ByVal name As String, ByVal destFileName As String)
        Using zip As ZipArchive = ZipFile.OpenRead(m_FileName)
            zip.GetEntry(name).ExtractToFile(destFileName, True)
        End Using
    End Sub

End Class
