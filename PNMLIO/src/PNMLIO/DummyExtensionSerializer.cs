/*
 * Implements the extension serializer interface with a fixed tool namespace and empty read and
 * write methods, so it neither parses nor emits extension content.
 */
using System;
using System.Xml;

using PNML;

namespace PNMLIO
{
    public class DummyExtensionSerializer : IPNMLExtensionSerializer
    {
        readonly static Uri toolNamespace_ns = new Uri(@"http://www.petritool.example/specs/extension/dummy");
        public Uri ToolNamespace => toolNamespace_ns;
        public void ReadXml(XmlNode node, IPNMLObject obj)
        { }
        public void WriteXml(XmlWriter wtr, IPNMLObject obj)
        { }
    }
}
