Imports PNML
Namespace PNMLExtension
''' <summary>
''' A base extension class that works in conjunction with a normal ExtensionSerializer.
''' </summary>
''' <remarks>
''' Normal attributes appear in child Label elements tagged with the xmlns:toolname of the currrent toolspecific element.
''' 0.00 - Should be thread safe, as a simple proxy to the concrete ExtensionSerializaer
''' </remarks>
Partial Public MustInherit Class Extension
    Implements PNMLIO.IPNMLExtensionSerializer

    ''' <summary>
    ''' Concrete subclasses need a public parameterless constructor because ExtensionCollector
    ''' creates them through Activator.CreateInstance.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
