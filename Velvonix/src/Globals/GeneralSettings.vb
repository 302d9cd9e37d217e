' Holds the application's user preferences as module-level observables, most of them boolean
' values kept in per-user registry entries named after the field. Some entries are built with a
' PNML or PNMLImaging feature object as their second argument. The ModeDependency helper forwards
' two token-game preferences into library feature flags, and only while the interface is in
' hand-gaming mode. The last array gathers the visibility-related preferences, including those two
' flags, into one list. Module fields initialize in textual order, so any field that reads another
' field must stay below it.
Imports PNMLUtilities

Namespace Velvonix.Globals
Module GeneralSettings
    ''' <summary>
    ''' .NET custom format with at least one integer digit, up to two decimals and no grouping:
    ''' 3.14159 gives "3.14", 0.5 gives "0.5" and 2.0 gives "2".
    ''' </summary>
    Friend Const DoubleFormat As String = "#######0.##"

    Friend mergeNodes As New Registry.HKCUBooleanObservable("mergeNodes", True)
    Friend keepFinalMarkingAfterAnimation As New Registry.HKCUBooleanObservable("keepFinalMarkingAfterAnimation", False)
    Friend newPlacesAreCaseSensitive As New Registry.AsHKCUBooleanObservable("newPlacesAreCaseSensitive", PNML.Features.NewPlacesAreCaseSensitive)
    Friend newTransitionsAreTimed As New Registry.AsHKCUBooleanObservable("newTransitionsAreTimed", PNML.Features.NewTransitionsAreTimed)
    Friend nodeCentersSnapToGrid As New Registry.HKCUBooleanObservable("nodeCentersSnapToGrid", False)
    Friend nodeBordersSnapToGrid As New Registry.HKCUBooleanObservable("nodeBordersSnapToGrid", False)
    Friend arcSupportPointsSnapToGrid As New Registry.HKCUBooleanObservable("arcSupportPointsSnapToGrid", False)
    Private Class ModeDependency
        ' Keeps the boToSet value equal to the boToGet value while the interface
        ' is in the required mode, and false in any other mode.
        ' The value is evaluated once on construction, and again on every
        ' mode change and on every change of the boToGet value.
        Private _boToGet As BooleanObservable
        Private _boToSet As BooleanObservable
        Private _reqMode As InterfaceModes.e_mode

        Public Sub New( _
        ByVal boToSet As BooleanObservable, _
        ByVal boToGet As BooleanObservable, _
        ByVal requiredMode As InterfaceModes.e_mode)

            _boToGet = boToGet
            _boToSet = boToSet
            _reqMode = requiredMode
            ' Each new mode re-evaluates the target, so leaving the required mode forces it to
            ' false even if the source is true.
            InterfaceModes.OnModeChange(New ObserverDelegate(AddressOf reflectObservedChange))
            boToGet.AddObserver( _
                New ObserverDelegate(AddressOf reflectObservedChange))
            ' Sets the target right away, so it is correct before the first mode or source change.
            reflectObservedChange()
        End Sub

        Private Sub reflectObservedChange()
            ' The first "=" assigns and the others compare: in handGaming with a true source the
            ' target becomes true, while in editing it becomes false whatever the source holds.
            _boToSet.Value = InterfaceModes.Mode = _reqMode AndAlso _boToGet.Value
        End Sub
    End Class

    Friend interactiveTokenGameIsTimeless As New Registry.HKCUBooleanObservable("interactiveTokenGameIsTimeless", True)
    ''' <summary>
    ''' Built for the observers its constructor registers, so outside hand gaming NetsAppearTimeless
    ''' stays false; it must stay below interactiveTokenGameIsTimeless, which it reads during
    ''' initialization.
    ''' </summary>
    Private iaitDependency As New ModeDependency( _
            PNML.Features.NetsAppearTimeless, _
            interactiveTokenGameIsTimeless, _
            InterfaceModes.e_mode.handGaming)

    Friend interactiveTokenGameIsNonFifo As New Registry.HKCUBooleanObservable("interactiveTokenGameIsNonFifo", True)
    ''' <summary>
    ''' Same coupling for ConsumptionIsNonFifo; it also relies on interactiveTokenGameIsNonFifo
    ''' being initialized above it.
    ''' </summary>
    Private iaifDependency As New ModeDependency( _
        PNML.Features.ConsumptionIsNonFifo, _
        interactiveTokenGameIsNonFifo, _
        InterfaceModes.e_mode.handGaming)

    Friend showCapacityEditor As New Registry.HKCUBooleanObservable("showCapacityEditor", False)
    Friend drawGrid As New Registry.HKCUBooleanObservable("drawGrid", True)
    Friend gridAround As New Registry.HKCUBooleanObservable("gridAround", True)
    ''' <summary>
    ''' Unlike the registry-backed settings, the grid size starts at 0 on every run and is not
    ''' stored here.
    ''' </summary>
    Friend gridSize As New IntegerObservable(0)
    Friend dontRedrawWhileDragging As New Registry.HKCUBooleanObservable("dontRedrawWhileDragging", False)
    Friend drawAssignedNames As New Registry.AsHKCUBooleanObservable("drawAssignedNames", PNMLImaging.Features.DrawAssignedNames)
    Friend drawIdentifiers As New Registry.AsHKCUBooleanObservable("drawIdentifiers", PNMLImaging.Features.DrawIdentifiers)
    Friend drawStores As New Registry.AsHKCUBooleanObservable("drawStores", PNMLImaging.Features.DrawStores)
    Friend drawJoinAndSplitChannels As New Registry.AsHKCUBooleanObservable("drawJoinAndSplitChannels", PNMLImaging.Features.DrawJoinAndSplitChannels)
    Friend drawOneToOneChannels As New Registry.AsHKCUBooleanObservable("drawOneToOneChannels", PNMLImaging.Features.DrawOneToOneChannels)
    Friend drawCapacityChannels As New Registry.AsHKCUBooleanObservable("drawCapacityChannels", PNMLImaging.Features.DrawCapacityChannels)
    Friend drawBeginAndEndChannels As New Registry.AsHKCUBooleanObservable("drawBeginAndEndChannels", PNMLImaging.Features.DrawBeginAndEndChannels)
    Friend markTimednessOnUntimedTransitions As New Registry.AsHKCUBooleanObservable("markTimednessOnUntimedTransitions", PNMLImaging.Features.MarkTimednessOnUntimedTransitions)
    Friend drawOneToOneTransitions As New Registry.AsHKCUBooleanObservable("drawOneToOneTransitions", PNMLImaging.Features.DrawOneToOneTransitions)
    Friend drawConnectionTypeArrows As New Registry.AsHKCUBooleanObservable("drawConnectionTypeArrows", PNMLImaging.Features.DrawConnectionTypeArrows)
    Friend drawResetterArcs As New Registry.AsHKCUBooleanObservable("drawResetterArcs", PNMLImaging.Features.DrawResetterArcs)
    Friend drawInhibitorArcs As New Registry.AsHKCUBooleanObservable("drawInhibitorArcs", PNMLImaging.Features.DrawInhibitorArcs)
    ''' <summary>
    ''' Declared with the base type but created as AsHKCUBooleanObservable, which the assignment
    ''' requires to derive from it.
    ''' </summary>
    Friend drawArcsAsSplines As Registry.HKCUBooleanObservable = New Registry.AsHKCUBooleanObservable("drawArcsAsSplines", PNMLImaging.Features.DrawArcsAsSplines)
    Friend markCaseInventingArcs As New Registry.AsHKCUBooleanObservable("markCaseInventingArcs", PNMLImaging.Features.MarkCaseInventingArcs)
    Friend ReadOnly Property DisplayedNamesAreEditable As Boolean
        Get
            ' Both name preferences must agree: showing assigned names with identifiers hidden and
            ' in edit mode gives true, but turning identifiers on makes it false.
            Return InterfaceModes.InEditMode AndAlso drawAssignedNames.Value AndAlso Not drawIdentifiers.Value
        End Get
    End Property
    ''' <summary>
    ''' The delegate is accepted but never registered, and OfferingExperimentalOptions is constantly
    ''' False, so no change is ever reported.
    ''' </summary>
    Friend Sub OnOfferExperimentalOptions(ByVal obs As ObserverDelegate)
    End Sub
    Friend ReadOnly Property OfferingExperimentalOptions As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Also includes the two feature flags written by ModeDependency, so a mode switch that flips
    ''' them shows up through this list; every listed field must be initialized above it.
    ''' </summary>
    Friend userPreferencesAffectingObjectVisibility As BooleanObservable() = _
        New BooleanObservable() { _
            drawGrid, _
            gridAround, _
            drawStores, _
            drawJoinAndSplitChannels, _
            drawOneToOneChannels, _
            drawCapacityChannels, _
            drawBeginAndEndChannels, _
            markTimednessOnUntimedTransitions, _
            drawOneToOneTransitions, _
            drawConnectionTypeArrows, _
            drawResetterArcs, _
            drawInhibitorArcs, _
            markCaseInventingArcs, _
            drawAssignedNames, _
            drawIdentifiers, _
            drawArcsAsSplines, _
            PNML.Features.NetsAppearTimeless, _
            PNML.Features.ConsumptionIsNonFifo}

End Module
End Namespace
