' Contracts for a boolean that may be undefined, and an observable variant that registers
' ObserverDelegate observers and clones itself.
Imports System
Namespace PNMLUtilities
Public Interface IBooleanDefinable
    Property IsDefined() As Boolean
    Property Value() As Boolean
End Interface

Public Interface IBooleanObservable
    Inherits IBooleanDefinable

    Sub AddObserver(ByVal obs As ObserverDelegate)
    Function Clone() As IBooleanObservable
End Interface
End Namespace
