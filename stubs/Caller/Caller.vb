' Stand-in for the calling application, which is not to be had here. Usage:
' Caller.exe SWITCH FILE1 [FILE2 [FILE3]] writes File1..File3 under the program's registry key,
' runs Project.exe with the switch, waits for it and prints the Result it wrote.
Imports Microsoft.Win32
Imports System.IO

Module Caller

    Const REG_KEY As String = "Software\Structure\Common"

    Sub Main(ByVal args As String())
        Dim aRegKey As RegistryKey = Registry.CurrentUser.CreateSubKey(REG_KEY)
        For i As Integer = 1 To 3
            aRegKey.SetValue("File" & i, If(i < args.Length, args(i), ""))
        Next
        ' Closed before the run and opened afresh after it, or Mono reads the old Result.
        aRegKey.Close()
        Process.Start(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Project.exe"), args(0)).WaitForExit()
        aRegKey = Registry.CurrentUser.OpenSubKey(REG_KEY)
        Console.WriteLine("Result " & aRegKey.GetValue("Result"))
        aRegKey.Close()
    End Sub

End Module
