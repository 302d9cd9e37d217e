' Abstract base tying generation of a FiringSequence, from a read-only selection or from a whole
' net, to the Applies check; subclasses supply all three methods.
Namespace FiringSequences
''' <see name="PNMLProperties.IPNMLProperty" />
Public MustInherit Class FiringSequenceGenerator : Implements IFiringSequenceGenerator
    ''''''''''''''''''''''''
    ''' <seealso cref="PNML.IPNMLSelectionRO" />
    Public MustOverride Function Execute(ByVal sel As PNML.IPNMLSelectionRO) As FiringSequence Implements IFiringSequenceGenerator.Execute
    ''''''''''''''''''''''''
    ''' <seealso cref="PNML.PNMLNet" />
    Public MustOverride Function Execute(ByVal net As PNML.PNMLNet) As FiringSequence Implements IFiringSequenceGenerator.Execute
    Public MustOverride Function Applies(ByVal sel As PNML.IPNMLSelectionRO) As Boolean Implements PNMLProperties.IPNMLProperty.Applies
End Class
End Namespace
