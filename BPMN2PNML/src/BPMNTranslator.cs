using System;
using System.Resources;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.Xml.Schema;
using PNMLUtilities;

namespace BPMN2PNML
{
	/// <summary>
	/// Translator from BPMN to PNML, with subnet (half a simple block) replacement
	/// </summary>
	public class Translator : IXMLFilter
	{
		public System.Xml.XmlReader Translate(System.Xml.XmlReader bpmnReader)
		{
			// The innermost call runs first: two-way flows become single flows before conversion,
			// and subnet replacement runs last, on the finished PNML.
			return pnmlSubnetReductionFilter.Translate(
				bpml2pnmlFilter.Translate(
				pnmlBiflowRemovalFilter.Translate(
				bpmnReader)));
		}

		/// <summary>
		/// These filters are static, so every Translator shares one instance of each stylesheet
		/// filter.
		/// </summary>
		static readonly XsltXmlFilter bpml2pnmlFilter = new XsltXmlFilter("XSLT\\PNMLElements.xsl");
		static readonly XsltXmlFilter pnmlSubnetReductionFilter = new XsltXmlFilter("XSLT\\ReplaceSimpleSubnets.xsl");
		static readonly XsltXmlFilter pnmlBiflowRemovalFilter = new XsltXmlFilter("XSLT\\FromBiflowToSingleFlow.xsl");
	}
}

/// <summary>
/// Because if the assembly has uncommitted changes in SVN, the latest SVN version number of the
/// assembly will be incorrect, the AssemblyHasUncommittedSVNChanges field is needed to record
/// if the SVN version number is a true reflection of the actual contents.
/// </summary>
internal static class AssemblyVersionProvider
{
    /// <summary>
    /// The version of Velvonix that this addin was built for.
    /// </summary>
    internal const string VelvonixVersion = "2.1";

    /// <summary>
    /// The last recorded SVN revision number when the assembly was built.
    /// </summary>
    internal const int LatestAssemblySVNRevision = 3985;

    /// <summary>
    /// This is false if there are no uncommitted SVN changes in the assembly when it was built,
    /// and true if the assembly was built with uncommitted SVN changes. In other words, this is
    /// false if, and only if, the assembly exactly corresponds to the specific SVN version number.
    /// </summary>
    internal const bool AssemblyHasUncommittedSVNChanges = false;

    /// <summary>
    /// This is VelvonixVersion, then LatestAssemblySVNRevision, then 0, so "2.1" and 3985 give
    /// "2.1.3985.0". Keep both strings in step whenever either constant changes.
    /// </summary>
    internal const string Version = "2.1.3985.0";
    internal const string FileVersion = "2.1.3985.0";
}
