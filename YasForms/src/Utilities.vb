Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Public Module Utilities

    ''' <summary>
    ''' Makes sure the separators in the menu are only visible
    ''' when a visible item follows.
    ''' </summary>
    ''' <returns>
    ''' True iff there is at least one menu item.
    ''' </returns>
    ''' <remarks>
    ''' This 'subroutine' can be used to see e.g. whether to
    ''' the dropdown menu should be visible.
    ''' </remarks>
    Public Function CorrectSeparatorVisibility(ByVal m As Menu) As Boolean
        Dim atLeastOne As Boolean = False

        ' This starts as True so that a separator at the top of the menu is hidden.
        Dim previousWasSeparator As Boolean = True
        For Each mi As MenuItem In m.MenuItems
            ' A submenu is shown only if at least one of its own items ends up visible. A
            ' visible submenu clears previousWasSeparator.
            If mi.IsParent = True Then
                ' corrects the items inside it
                Dim anyMenuItemVisible As Boolean = CorrectSeparatorVisibility(mi)
                mi.Visible = anyMenuItemVisible
                If anyMenuItemVisible Then previousWasSeparator = False
                atLeastOne = atLeastOne OrElse anyMenuItemVisible
            ElseIf mi.Text = "-" Then
                ' Korrigeer menu -> geen aaneenrijging van scheidingen
                If previousWasSeparator Then
                    mi.Visible = False
                Else
                    mi.Visible = True
                    previousWasSeparator = True
                    atLeastOne = True
                End If
            Else
                ' Hidden ordinary items are ignored, so separators around them still collapse
                ' into one.
                If (mi.Visible) Then
                    previousWasSeparator = False
                    atLeastOne = True
                End If
            End If
        Next
        ' laatste scheidingteken niet zichtbaar maken
        For i As Integer = m.MenuItems.Count - 1 To 0 Step -1
            Dim mi As MenuItem = m.MenuItems.Item(i)
            If mi.Text = "-" Then
                mi.Visible = False
            ElseIf mi.Visible Then
                ' stop by last menu item, else do nothing
                Exit For
            End If
        Next
        Return atLeastOne
    End Function

End Module
