using System.Xml;

namespace PNMLUtilities
{
	/// <summary>
	/// A definition for an xml filter
	/// </summary>
	public interface IXMLFilter
	{
		/// <summary>
		/// Returns a reader over the filtered document, built from the given input reader.
		/// </summary>
		XmlReader Translate(XmlReader rdr);
	}
}
