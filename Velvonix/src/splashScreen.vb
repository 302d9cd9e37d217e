' A splash form whose only runtime work is, on load, to show the build identifier text from
' Globals.Installation in the version label.
Option Explicit On 
Option Strict On

Imports PNML

Imports PNMLUtilities
Imports BPMN2PNML

Imports System.Drawing.Text
Imports PNML2VDX

Namespace Velvonix
Friend Class splashScreen

    Friend Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region " Code "

    Private Sub splashScreen_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.lblVersion.Text = Globals.Installation.BuildIdText

    End Sub

#End Region

End Class
End Namespace
