' Module that titles a properties window from a PNML object's kind and name.
Option Strict On
Option Explicit On
Imports PNML
Imports System.Windows.Forms

Namespace Velvonix
Module PropertyUtilities

    Friend Sub SetTitle(ByVal ctrl As System.Windows.Forms.Control, ByVal subject As PNMLObject)
        ' Does nothing when either argument is Nothing; a null reference raised while building the
        ' title is swallowed and leaves the old text.
        If ctrl Is Nothing OrElse subject Is Nothing Then Return
        Try
            ctrl.Text = "Properties of " & subject.kind & " " & subject.name
        Catch ex As System.MissingMethodException
            ctrl.Text = "Properties of " & subject.kind & " " & subject.name
        Catch ex As System.NullReferenceException
        End Try
    End Sub

End Module
End Namespace
