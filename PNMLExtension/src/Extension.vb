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

    ''' <summary>
    ''' The namespace of the tool whose toolspecific data this extension handles.
    ''' </summary>
    Public MustOverride ReadOnly Property ToolNamespace() As System.Uri Implements PNMLIO.IPNMLExtensionSerializer.ToolNamespace

    Private Sub implementsExtensionSerializer_ReadXml(ByVal node As Xml.XmlNode, ByVal obj As IPNMLObject) Implements PNMLIO.IPNMLExtensionSerializer.ReadXml
        readXml(node, CType(obj, PNMLObject))
    End Sub
    Private Sub implementsExtensionSerializer_WriteXml(ByVal wtr As Xml.XmlWriter, ByVal obj As IPNMLObject) Implements PNMLIO.IPNMLExtensionSerializer.WriteXml
        writeXml(wtr, CType(obj, PNMLObject))
    End Sub
    ''' <summary>
    ''' Reads this extension's data for obj from node.
    ''' </summary>
    Protected MustOverride Sub readXml(ByVal node As Xml.XmlNode, ByVal obj As PNMLObject)
    ''' <summary>
    ''' Writes this extension's data for obj to wtr.
    ''' </summary>
    Protected MustOverride Sub writeXml(ByVal wtr As Xml.XmlWriter, ByVal obj As PNMLObject)

    ''' <summary>
    ''' The editors this extension offers for obj; none by default.
    ''' </summary>
    Public Overridable Function GetLabelEditors(ByVal obj As PNMLObject) As LabelEditor()
        Return New LabelEditor(-1) {}
    End Function

End Class
End Namespace
