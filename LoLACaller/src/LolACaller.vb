' Turns a PNMLDocument into LoLA input text and runs lola.exe on it, returning the program's
' standard output. getAnalysis exports the document through getLoLAString, then passes the text to
' callLoLA, which pipes it to the process's standard input.
Imports PNML
Imports PNMLIO
Imports PNML2Lola.IO
Imports System.IO
Imports System.Reflection
Imports System.Diagnostics

Public Class LolACaller


		''' <summary>give back the LoLA string</summary>
	Public Shared Function getLoLAString(ByVal doc As PNMLDocument) As String
		Dim bu As New System.Text.StringBuilder
		Dim sw As New StringWriter(bu)
		' exportToLola writes into the StringWriter, which fills the builder read back below.
		Call exportToLola(doc, sw)
		Return bu.ToString()
	End Function


	Public Shared Function getAnalysis(ByVal doc As PNMLDocument) As String
		Dim lolaString As String = getLoLAString(doc)
		Return callLoLA(lolaString)
	End Function

	Public Shared Function callLoLA(ByVal lolastring As String) As String

		Using proc As New Process
		Dim output As String = Nothing

		With proc.StartInfo
			.FileName = giveLoLAPath()
			.UseShellExecute = False
			.Arguments = "-P"
			.RedirectStandardInput = True
			.RedirectStandardOutput = True
			.CreateNoWindow = True
			.ErrorDialog = True
		End With
		Try
			proc.Start()
			' CRLF line endings become bare LF before the text is piped in.
			proc.StandardInput.Write(lolastring.Replace(vbCrLf, vbLf))
			' Closing input signals its end, so ReadToEnd below can finish.
			proc.StandardInput.Close()
			output = proc.StandardOutput.ReadToEnd()
			proc.WaitForExit()
		Catch ex As Exception
			Try
				' A process still running after a failure is killed before the exception is
				' rethrown.
				If Not proc.HasExited Then proc.Kill()
			Catch
			End Try
			Throw
		End Try
		Return output
		End Using
	End Function


	''' <summary>
	''' Find the path to lola
	''' </summary>
	''' <remarks>Searches the parent directories for a dll-bin directory containing lola.exe</remarks>
	Protected Shared Function giveLoLAPath() As String
		Dim execu As String = Assembly.GetExecutingAssembly().Location
		Dim edi As DirectoryInfo = Directory.GetParent(execu)
		While edi IsNot Nothing
			Dim buDir() As DirectoryInfo = edi.GetDirectories("dll-bin")
			If buDir.Length > 0 Then
				Dim files() As FileInfo = buDir(0).GetFiles("lola.exe")
				If files.Length > 0 Then
					Return files(0).FullName
				End If
			End If
			edi = edi.Parent
		End While

		' No ancestor directory held dll-bin with lola.exe.
		Return ""

	End Function

End Class
