' Entry point that runs the main form; on a fatal exception, Retry re-enters Main, Ignore rethrows
' and Abort ends quietly.
Namespace Velvonix

Module Main
	<STAThread()> _
	Sub Main()
		Try
			Control.CheckForIllegalCrossThreadCalls = False
			Application.Run(New MainForm)
		Catch ex As Exception
			Select Case MessageBox.Show("Sorry, but Velvonix has run into a critical problem: " & ex.Message, "Fatal error!", MessageBoxButtons.AbortRetryIgnore)
				Case DialogResult.Retry : Main()
				Case DialogResult.Ignore : Throw ex
			End Select
		End Try
	End Sub
End Module

End Namespace
