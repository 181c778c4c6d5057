' Runs one operation on a ZIP archive. The command-line switch picks the operation, and the file
' names come from a key under the current user's registry. Main checks the switch and calls
' GetFileName, which loads File1, File2 and File3 into module fields and opens the archive into
' m_Zip. It then hands off to one of five operation functions, and all of them read those shared
' fields. Each step reports failure in a message box and returns 0, or returns 1 on success. Main
' writes the outcome back to the same key as Result, which is 0 when no operation ran.
Imports Microsoft.Win32
Imports System.IO

Module MainMod

    ''' <summary>
    ''' The same key supplies the input file names and receives the Result value.
    ''' </summary>
    Const REG_KEY As String = "Software\Structure\Common"

	''' <summary>
	''' aFile1 is the archive path, aFile2 the file or entry to act on, and aFile3 an optional
	''' target; GetFileName fills all three.
	''' </summary>
	Dim aFile1 As String
	Dim aFile2 As String
	Dim aFile3 As String

    ''' <summary>
    ''' The opened archive shared by every operation; it stays Nothing until GetFileName reaches the
    ''' open step.
    ''' </summary>
    Dim m_Zip As C1.C1Zip.C1ZipFile

    <STAThread()> _
    Public Sub Main()

		Dim aRet As Integer = 0

        '# レジストリよりZIPファイルおよび操作対象ファイル名を取得 #
        Dim aRegKey As RegistryKey

        ' Command() returns the whole argument string, so only an exact switch such as "-C"
        ' matches below; "-c" or extra arguments go to Case Else.
        Dim aCommand As String = Command()
		If aCommand ="" Then
			MsgBox("起動情報に誤りがあります(-1)", MsgBoxStyle.Critical, "致命的エラー")
        Else
            ' When loading or opening fails, no operation runs and aRet stays 0.
            If GetFileName() > 0 Then
				Select Case aCommand
				Case "-C"				'圧縮
					aRet = CompressZipFile()
				Case "-E"				'展開
					aRet = ExtractZipFile()
				Case "-D"				'削除
					aRet = DeleteZipFile()
				Case "-M"				'移動
					aRet = MoveZipFile()
				Case "-R"				'変更
					aRet = RenameZipFile()
				Case Else
					MsgBox("起動情報に誤りがあります(-1)", MsgBoxStyle.Critical, "致命的エラー")
				End Select
			End If
		End If

        aRegKey = Registry.CurrentUser.OpenSubKey(REG_KEY, True)
        aRegKey.SetValue("Result", aRet)
        aRegKey.Close()

    End Sub

    Public Function GetFileName() As Integer

        ' Starts at 1 and drops to 0 when File1 is empty, the key cannot be read, or the archive
        ' fails to open.
        GetFileName = 1

        Try

            Dim aRegKey As RegistryKey
            aRegKey = Registry.CurrentUser.OpenSubKey(REG_KEY, True)

            aFile1 = aRegKey.GetValue("File1", "")
            aFile2 = aRegKey.GetValue("File2", "")
            aFile3 = aRegKey.GetValue("File3", "")

            aRegKey.Close()

            If aFile1 = "" Then
				MsgBox("起動情報に誤りがあります(-3)", MsgBoxStyle.Critical, "致命的エラー")
                GetFileName = 0
                Exit Function
            End If

			' Example: "data" becomes "data.zip", while "DATA.ZIP" is kept because the extension
			' is lowercased before comparing.
			If Path.GetExtension(aFile1).ToLower <> ".zip" Then
				aFile1 += ".zip"
			End If

            m_Zip = New C1.C1Zip.C1ZipFile
            Try
                m_Zip.Open(aFile1)
            Catch
                MsgBox("無効な ZIP ファイルです", MsgBoxStyle.Critical, "致命的エラー")
                GetFileName = 0
            End Try

        Catch
            MsgBox("起動情報に誤りがあります(-2)", MsgBoxStyle.Critical, "致命的エラー")
            GetFileName = 0
        End Try

    End Function

    '# [圧縮] 操作 #
    Public Function CompressZipFile() As Integer

        CompressZipFile = 1

        ' File2 must exist on disk before it is added as an entry.
        If File.Exists(aFile2) = False Then
            MsgBox("無効なファイルです", MsgBoxStyle.Critical, "致命的エラー")
            Return 0
        End If

        Try
            '# 圧縮 #
            m_Zip.Entries.Add(aFile2)
        Catch
            Call ShowError()
            CompressZipFile = 0
        End Try

    End Function

    '# [展開] 操作 #
    Public Function ExtractZipFile() As Integer

        ExtractZipFile = 1

        ' Here File2 is an entry name inside the archive; if there is no such entry, the function
        ' fails without trying.
        If m_Zip.Entries.Contains(aFile2) Then
            Try
                ' Without File3 the library picks the destination; otherwise File3 is the
                ' destination path.
                If aFile3 = "" Then
                    m_Zip.Entries.Extract(aFile2)
                Else
                    m_Zip.Entries.Extract(aFile2, aFile3)
                End If
            Catch
                Call ShowError()
                ExtractZipFile = 0
            End Try
        Else
            Call ShowError()
            Return 0
        End If

    End Function

    '# [削除] 操作 #
    Public Function DeleteZipFile() As Integer

        DeleteZipFile = 1

        If m_Zip.Entries.Contains(aFile2) Then
            Try
                m_Zip.Entries.Remove(aFile2)
            Catch
                Call ShowError()
                DeleteZipFile = 0
            End Try
        Else
            Call ShowError()
            Return 0
        End If

    End Function

    '# [移動] 操作 #
    Public Function MoveZipFile() As Integer

        ' A destination is required, so an empty File3 fails before the archive is touched.
        If aFile3 = "" Then
            Call ShowError()
            Return 0
        End If

        MoveZipFile = 1

        If m_Zip.Entries.Contains(aFile2) Then
            Try
                ' Extraction comes first, so the entry is removed only after a copy exists.
                m_Zip.Entries.Extract(aFile2, aFile3)
                m_Zip.Entries.Remove(aFile2)
            Catch
                Call ShowError()
                MoveZipFile = 0
            End Try
        Else
            Call ShowError()
            Return 0
        End If

    End Function

    '# [変更] 操作 #
    Public Function RenameZipFile() As Integer

        Dim aTemp As String

        If aFile3 = "" Then
            Call ShowError()
            Return 0
        End If

        RenameZipFile = 1

        If m_Zip.Entries.Contains(aFile2) Then
            ' Renames by extracting under the new name in the temp folder and adding it back; e.g.
            ' "C:\Temp" plus "b.txt" gives "C:\Temp\b.txt".
            aTemp = Path.GetTempPath
            If Right(aTemp, 1) <> "\" Then
                aTemp = aTemp + "\"
            End If
            aTemp += aFile3
            Try
                m_Zip.Entries.Extract(aFile2, aTemp)
                m_Zip.Entries.Remove(aFile2)
                m_Zip.Entries.Add(aTemp)
                ' The temp copy is deleted only after Add has run.
                File.Delete(aTemp)
            Catch
                Call ShowError()
                RenameZipFile = 0
            End Try
        Else
            Call ShowError()
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Shared failure message used by every operation.
    ''' </summary>
    Private Sub ShowError()
        MsgBox("操作に失敗しました", MsgBoxStyle.Critical, "致命的エラー")
    End Sub

End Module
