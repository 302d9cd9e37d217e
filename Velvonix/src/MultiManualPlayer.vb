Imports System.Windows.Forms

Imports PN = PNML
Imports PNE = PNMLExtension
Imports PNTG = PNMLTokenGame
Imports YasForms.UserControls
Imports YasForms.Dialogs

Namespace Velvonix

Partial Public Class MultiManualPlayer
  Inherits TilingTabControl

  ''' <summary>
  ''' Only runs designer setup; any tiling behaviour comes from TilingTabControl.
  ''' </summary>
  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub

End Class
End Namespace
