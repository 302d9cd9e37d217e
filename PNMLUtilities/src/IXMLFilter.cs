/*
 * Declares a filter that maps an input XmlReader to another XmlReader.
 */
using System.Xml;

namespace PNMLUtilities
{
	public interface  IXMLFilter
	{
		XmlReader Translate(XmlReader rdr);
	}
}
