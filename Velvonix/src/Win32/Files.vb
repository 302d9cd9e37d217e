' Opens an existing file in its default program, or shows a message when the file is missing.
Imports System
Imports System.IO
Imports System.Diagnostics

Namespace Velvonix.Win32

	Friend Module Files

		Friend Sub OpenWith(ByVal fileName As String)
			If File.Exists(fileName) Then
				Try
					Process.Start(fileName)
				Catch ex As Exception
					' If starting the file directly throws, the shell's Open With dialog lets the
					' user choose a program for the same path.
					Dim startInfo As New ProcessStartInfo("rundll32.exe", "shell32.dll,OpenAs_RunDLL " & fileName)
					Process.Start(startInfo)
				End Try
			Else
				MessageBox.Show("The user guide could not be found.", "Not available!", MessageBoxButtons.OK)
			End If
		End Sub

	End Module

End Namespace
