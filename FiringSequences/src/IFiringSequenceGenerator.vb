Imports PNML

Namespace FiringSequences
''''''''''''''''''''''''''''
''' <see name="PNMLProperties.IPNMLProperty" />
Public Interface IFiringSequenceGenerator : Inherits PNMLProperties.IPNMLProperty
    ''''''''''''''''''''''''
    ''' <seealso cref="PNML.IPNMLSelectionRO" />
    Function Execute(ByVal sel As IPNMLSelectionRO) As FiringSequence
    ''''''''''''''''''''''''
    ''' <seealso cref="PNML.PNMLNet" />
    Function Execute(ByVal net As PNMLNet) As FiringSequence
End Interface
''''''''''''''''''''''''''''
End Namespace
