using System;
using System.Xml;
using PNML;

namespace PNMLIO
{
    //! Provides an easy way to associate a pnml extension object factory 
    //! with XML read/write operations.
    public interface IPNMLExtensionSerializer
    {
        //! The namespace of the tool whose extension data this serializer handles.
		Uri ToolNamespace {
			// Read-only property; the net document presumably matches this value against a tool
			// extension's declared namespace to pick the serializer that handles it.
			get;
		}
        
        //! Called to read an extension associated with a 
        //! pnml element from an XML node.
		void ReadXml(XmlNode node, IPNMLObject obj);

        //! Called to write an extension associated with a 
        //! pnml element to an XmlWriter.
		void WriteXml(XmlWriter wtr, IPNMLObject obj);
    } // IPNMLExtensionSerializer
} // PNMLIO
