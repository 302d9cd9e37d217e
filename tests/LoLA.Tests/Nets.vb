Imports System.Drawing
Imports PNML

''' <summary>Small nets built in code, as the editor builds them.</summary>
Module Nets
    ''' <summary>
    ''' Adds one token per count; a count of 0 or less leaves the place unmarked. Every place gets
    ''' the same position and size.
    ''' </summary>
    Function Place(doc As PNMLDocument, tokens As Integer) As PNMLPlace
        Dim p As New PNMLPlace(False, False, New Point(50, 50), New Size(20, 20), doc)
        For i As Integer = 1 To tokens
            p.Marking.Add(New PNMLTokenContent())
        Next
        Return p
    End Function

    ''' <summary>
    ''' Gives the transition one arc in from pre and one out to post; isXor defaults to False.
    ''' </summary>
    Function Transition(doc As PNMLDocument, pre As PNMLPlace, post As PNMLPlace, Optional isXor As Boolean = False) As PNMLTransition
        Dim t As New PNMLTransition(isXor, New Point(100, 50), New Size(20, 20), doc)
        Connecting.Connect(pre, t)
        Connecting.Connect(t, post)
        Return t
    End Function
End Module
