' Entry point that runs the main form and, if an exception escapes it, asks the user whether to
' abort, retry or ignore.
Imports System.Windows.Forms

Namespace Velvonix
Module Startup

    <STAThread()> _
    Public Sub Main()
        Try
            Dim appform As New MainForm
            Application.Run(appform)

        Catch ex As Exception
            ' Retry calls Main again, creating a new main form; Ignore rethrows the exception;
            ' Abort or closing the box simply ends.
            Select Case MessageBox.Show( _
            "Sorry, but Velvonix has run into a critical problem: " & ex.Message, _
            "Fatal error!", _
            MessageBoxButtons.AbortRetryIgnore)

                Case DialogResult.Retry
                    Main()

                Case DialogResult.Ignore
                    Throw ex

                Case Else
                    Exit Sub

            End Select

        End Try

    End Sub
End Module
End Namespace
