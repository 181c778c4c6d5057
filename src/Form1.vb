''' <summary>
''' Clicking the button reloads the registry file names, then renames an archive entry.
''' </summary>
Public Class Form1

	Public Sub New()
		InitializeComponent()
	End Sub

	Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

		MainMod.GetFileName()
		MainMod.RenameZipFile()

	End Sub

End Class
