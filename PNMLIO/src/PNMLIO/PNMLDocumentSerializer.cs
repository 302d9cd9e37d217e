/*
 * Reads and writes Petri-net documents in a PNML XML dialect through IXmlSerializable. ReadXml
 * strips namespaces with an XSLT filter, validates against a schema loaded by the constructor when
 * that schema read without errors, loads an XmlDocument and builds a PNMLDocument from its net,
 * page, place, transition, comment and arc elements. Nodes are built before arcs and XOR weights,
 * because those later steps find their endpoints by id through the document. Tool-specific data is
 * accepted either as plain children or inside toolspecific wrappers. WriteXml hands the stored
 * document to a nested visitor that writes it back, and both directions pass extension data
 * through an injected IPNMLExtensionSerializer.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Reflection;
using System.Collections;
using System.Drawing;
using System.Globalization;
using PNMLUtilities;
using XML=PNMLUtilities.XML;
using PNML;
using PNML.Collections;
using System.Text.RegularExpressions;

#pragma warning disable 1591

namespace PNMLIO
{
  /// <summary>
  /// Holds one document in _doc, shared by both directions: ReadXml replaces it after a successful
  /// parse, WriteXml writes it, and Document lets callers read or swap it in between.
  /// </summary>
  public class PNMLDocumentSerializer : IXmlSerializable
	{
    /// <summary>
    /// Written as the type attribute of every net element on output; it does not match isEpnml1, so
    /// files written here are read back through the page-based branch of parseAndStoreDocument.
    /// </summary>
    private const string EpnmlNetType = "http://www.velvonix.org/specs/epnml-2.0";
    /// <summary>
    /// Namespace for written elements outside any toolspecific wrapper; currentNamespace switches
    /// between this and the next constant.
    /// </summary>
    private const string Pnml20Namespace = "http://www.pnml.org/version-2009/grammar/pnml";
    private const string VelvonixNamespace = "http://www.velvonix.org/specs/toolspec-2.0";

    /// <summary> toolName and toolVersion are stored as part of .epnml toolspec attribute. </summary>
    private const string toolName = "Velvonix";
    /// <summary>
    /// XPath step that selects toolspecific wrapper elements whose tool attribute is the same
    /// literal as toolName, so the two must stay equal for reading and writing to agree.
    /// </summary>
    private const string velvonixSpecific = "toolspecific[@tool='Velvonix']";


    /// <summary>
    /// Shared fallback used when the constructor receives no extension serializer, so later calls
    /// on _extSerializer need no null checks.
    /// </summary>
    private static readonly DummyExtensionSerializer dummyExtSerializer = new DummyExtensionSerializer();
    /// <summary>
    /// Starts as an empty document, so calling WriteXml before any ReadXml writes an empty net.
    /// </summary>
    private PNML.PNMLDocument _doc = new PNML.PNMLDocument();
    /// <summary> toolVersion is the version of the assembly this program consists of. </summary>
    private static string toolVersion
    {
      // Version of the running assembly; enterToolSpecific writes it into the version attribute of
      // every toolspecific element it opens.
      get {return Assembly.GetExecutingAssembly().GetName().Version.ToString();}
    }

    /// <summary>
    /// Null when the schema file is missing, unreadable or raised any error event while reading;
    /// ReadXml then skips validation entirely.
    /// </summary>
    private readonly XmlSchema _schema;
    /// <summary>
    /// Counts error-severity events raised by XmlSchema.Read in the constructor; warnings are not
    /// counted.
    /// </summary>
    private int _nrErrorsInLastSchema = 0;
    /// <summary>
    /// May be null; validation events are then dropped and parsing goes on.
    /// </summary>
    private readonly PNMLValidationEventHandler _errorHandler;
    private readonly IPNMLExtensionSerializer _extSerializer;
    /// <summary>
    /// Static and created lazily by the first ReadXml, then shared by all instances; if creation
    /// throws, it stays null and the next ReadXml tries again.
    /// </summary>
    private static IXMLFilter namespaceRemover;
    /// <summary>
    /// Case-insensitive match of "epnml" followed anywhere later by "1"; for example a type
    /// attribute ending in "EPNML-1" matches and selects the flat layout in parseAndStoreDocument.
    /// </summary>
    private static readonly Regex isEpnml1 = new Regex("epnml.*1", RegexOptions.IgnoreCase|RegexOptions.Compiled);
    /// <summary>
    /// A fixed culture so that "2.5" parses as two and a half whatever the machine locale is.
    /// </summary>
    private static readonly CultureInfo toDouble_yCultureInfo = new CultureInfo("en-US");
    
    /// <summary> Returns the document that has most recently been deserialized.  </summary>
    public PNMLDocument Document
    {
      get {return _doc;}
      set {_doc = value;}
    }


    private void passValidationEvent(Object sender, PNMLValidationEventArgs e)
    {
      if (_errorHandler != null)
        _errorHandler(sender, e);
    }

    /// <summary>
    /// Subscribes to a validating reader's events, wraps each in PNMLValidationEventArgs and
    /// forwards it to the handler. It also records whether the handler set Cancel, which ReadXml
    /// checks after loading to skip parsing.
    /// </summary>
    private class ValidationEventPasser
    {
      private bool _cancelled = false;
      public bool Cancelled
      {
        get {return _cancelled;}
      }

      private readonly PNMLValidationEventHandler _eventPasser;

      public ValidationEventPasser(XmlValidatingReader vr,
        PNMLValidationEventHandler eventPasser)
      {
        vr.ValidationEventHandler += 
          new ValidationEventHandler(passSchemaValidationEvents);
        _eventPasser = eventPasser;
      }

      private void passSchemaValidationEvents(Object sender, ValidationEventArgs e)
      {
        if (_eventPasser != null)
        {
          PNMLValidationEventArgs eArgs = new PNMLValidationEventArgs(e);
          _eventPasser(sender, eArgs);
          // Overwritten on every event, so only the last event's Cancel choice counts: a later
          // event left uncancelled clears an earlier cancel.
          _cancelled = eArgs.Cancel;
        }
      }
    }

    #region Reading EPNML.
    /// <summary> See explanation in IXmlSerializable. </summary>
    public XmlSchema GetSchema()
    {
      return _schema;
    }

    /// <summary>
    /// Handler passed to XmlSchema.Read; it only counts errors so the constructor can reject a
    /// schema that loaded with problems.
    /// </summary>
    private void recordSchemaValidityEvent(Object sender, ValidationEventArgs e)
    {
			if (e.Severity == XmlSeverityType.Error) _nrErrorsInLastSchema++;
    }

    /// <summary> Initializes this serializer that will
    /// serialize and deserializea one PNMLDocument.  </summary>
    /// <param name="errorHandler">Will be called upon an XML schema validation error,
    /// if ReadXml is called to deserialize another document.
    /// Specify null if do not with to validate, which prevents
    /// schemaabsense nor schemaerror messages. </param>
    /// <param name="extSerializer">A serializer that will be used on all
    /// possibly occurring embedded extensions.</param>
    public PNMLDocumentSerializer(PNMLValidationEventHandler errorHandler, 
      IPNMLExtensionSerializer extSerializer)
    {
      _errorHandler = errorHandler;
      // Substituting the dummy here lets every later read and write call the extension serializer
      // unconditionally.
      if (extSerializer == null)
      {
        _extSerializer = dummyExtSerializer;
      }
      else
      {
				_extSerializer = extSerializer;
      }

			// Probe the xml schema file.
			var schemaHandler = new ValidationEventHandler(recordSchemaValidityEvent);
			// Reset before reading so that only errors from this schema read count.
			_nrErrorsInLastSchema = 0;
			try
			{
				// The path is resolved against the installation folder. A missing file, malformed
				// XML or any other exception leaves _schema null, and ReadXml then runs without
				// validation.
				_schema = XmlSchema.Read(new XmlTextReader(Installation.FullPathToFile("XMLSchema\\Velvonix_EPNML.xsd")), schemaHandler);
			}
			catch (Exception)
			{
				_schema = null;
			}
			// A schema that loaded but raised error events is discarded as well, so validation
			// only runs with a schema that read without errors.
			if (_nrErrorsInLastSchema > 0)
			{ // Schema available but with errors.
	  		_schema = null;
			}
    }

    /// <summary> Reads an EPNML net or document
    /// using this reader's PNMLValidationEventHandler.</summary>
    /// <param name="rdr"> A reader positioned at the beginning of
    /// the EPNML document to be deserialized. </param>
    public void ReadXml(XmlReader rdr)
    { // Work around namespace issue: Remove all those distortive namespaces.
      // The XSLT filter is built once and reused; failure to load it is turned into an
      // ApplicationException, because no document can be read without it.
      if (namespaceRemover == null)
      {
        try
        {
          namespaceRemover = new XsltXmlFilter("XSLT\\RemoveNamespaces.xsl");
        }
        catch (Exception e)
        {
          throw new ApplicationException("Fatal installation problem: cannot read any process models.", e);
        }
      }
      // Translate returns a new reader over the namespace-free output. Later XPath queries such as
      // "/pnml/net" and "toolspecific[@tool=...]" rely on this, since they use no namespace
      // manager.
      rdr = namespaceRemover.Translate(rdr);

      // Validate before parsing.
      ValidationEventPasser validationPasser = null;
      XmlValidatingReader validatedReader;
      if (GetSchema() != null)
      {
        // XmlValidatingReader accepts only an XmlTextReader at run time, so any other reader is
        // first converted to a text reader.
        if (rdr is XmlTextReader)
        {
          validatedReader = new XmlValidatingReader(rdr);
        }
        else
        {
          validatedReader = new XmlValidatingReader(PNMLUtilities.XML.TextReaderFromReader(rdr));
        }

        validatedReader.Schemas.Add(GetSchema());
	      validatedReader.ValidationType = ValidationType.Schema;
        // Attaching this handler means schema errors are reported as events rather than thrown, so
        // with a null _errorHandler invalid input is still loaded and parsed.
        validationPasser = new ValidationEventPasser(validatedReader, _errorHandler);
        rdr = validatedReader;
      }

      // Parse document for root element at once:
      XmlDocument xmlDoc = new XmlDocument();
      // A read error, validation or other, reaches the caller.
      xmlDoc.Load(rdr);
      // When the handler cancelled on the last validation event, _doc keeps the previously read
      // document.
      if ( (validationPasser != null) && (validationPasser.Cancelled) )
        return;

      if (xmlDoc == null)
        return;
      // Replaces the stored document only after loading and validation have finished.
      _doc = parseAndStorePNML(xmlDoc);
    }
    #endregion


    #region Writing EPNML.
    /// <summary> Writes the the EPNML document that has been read most recently. </summary>
    /// <param name="writer"> A writer positioned at the appropriate
    /// place of the EPNML document where to generate the new content. </param>
    public void WriteXml(XmlWriter writer)
    {
      // A new visitor per call, so the arc id generator and the tool-specific nesting depth start
      // fresh on every write.
      visitCreateEPNMLFile writeSession = new visitCreateEPNMLFile(writer, _extSerializer);
      writeSession.visitDocument(_doc);
    }
    #endregion


    #region Parsing helpers.
		/// <summary>
		/// Any failure returns "", including a node without an attributes collection or a missing
		/// attribute, where GetNamedItem gives null and reading Value throws.
		/// </summary>
		private static string getAttributeString(XmlNode node, string attribute)
		{
			try
			{
				return node.Attributes.GetNamedItem(attribute).Value;
			}
			catch (Exception)
			{
				return "";
			}
		}

		/// <summary>
		/// Parsed through toInteger, so "12.6" gives 13 and a missing or unparsable attribute gives
		/// 0.
		/// </summary>
		private static int getAttributeInt(XmlNode node, string attribute)
		{
			return toInteger(getAttributeString(node, attribute));
		}

		/// <summary>
		/// Only the exact strings "true" and "1" count as true; "True", "yes", a missing attribute
		/// or anything else gives false.
		/// </summary>
		private static bool getAttributeBool(XmlNode node, string attribute)
		{
			string attributeValue = "";
			try
			{
				attributeValue = node.Attributes.GetNamedItem(attribute).Value;
			}
			catch (Exception)
			{
			}
			switch (attributeValue)
			{
				case "true": case "1": return true;
				case "false": case "0": return false;
				default: return false;
			}
		}

		/// <summary>
		/// Split(null) splits on every whitespace character, and concatenating the parts drops all
		/// whitespace, not only the ends: " 1 2 " becomes "12".
		/// </summary>
		private static string whitespaceNormalized(string s)
		{
			return String.Concat(s.Trim().Split(null));
		}

		/// <summary>
		/// Returns "" for a null node or an InnerText failure. Whitespace is removed first, then
		/// the comma swap is applied, then entity text is replaced in order, so inner text
		/// "&amp;amp;lt;" becomes "&amp;lt;" and then "&lt;".
		/// </summary>
		private static string getElementValue(XmlNode node, bool normalizeWhitespace, bool replaceDot)
		{
			if (node == null)
				return "";
			string s;
			try
			{
				s = node.InnerText;
			}
			catch (Exception)
			{
				return "";
			}
			if (normalizeWhitespace)
				s = whitespaceNormalized(s);
			if (replaceDot)
				s = s.Replace(".", ",");
			s = s.Replace("&amp;", "&");
			s = s.Replace("&lt;", "<");
			s = s.Replace("&gt;", ">");
			return s;
		}

		/// <summary> Reads all nets of the given PNML. A single net becomes
		/// the document; several nets become the pages of one new document. </summary>
    private PNMLDocument parseAndStorePNML(XmlDocument xmlDoc)
    {
      // Absolute path on the namespace-free document; only net elements directly under the pnml
      // root are counted.
      XmlNodeList netNodeList = xmlDoc.SelectNodes("/pnml/net");
      switch (netNodeList.Count)
      {
        // With no net, the extension serializer still gets the pnml root and reads into a fresh
        // empty document.
        case 0:
          PNMLDocument doc = new PNMLDocument();
          _extSerializer.ReadXml(xmlDoc.SelectSingleNode("/pnml"), doc);
          return doc;
        case 1:
          return parseAndStoreDocument(netNodeList.Item(0), _extSerializer);
        // Several nets are each parsed into a separate document, then copied into pages of one new
        // document.
        default:
          // Many nets. Create a new document of its own with all read nets as its pages.
          ArrayList readNets = new ArrayList();
          foreach (XmlNode netNode in netNodeList)
            readNets.Add(parseAndStoreDocument(netNode, _extSerializer));
          PNMLDocument pagesDoc = new PNML.PNMLDocument();
          // This flag makes visitPossiblyMultiNet write the pages back as separate net elements,
          // so a multi-net file round-trips with the same number of nets.
          pagesDoc.TryToWriteAsMultipleNets = true;
          int spacing = 0;
          foreach (PNMLDocument netDocument in readNets)
          { PNMLPage page = new PNMLPage(new Point(spacing*PNMLNode.DefaultSize.Width*2, PNMLNode.DefaultSize.Height*2), PNMLNode.DefaultSize, pagesDoc);
            page.net.CopyFrom(netDocument.ReferredThenRefs);
            page.net.Name = ((PNML.INamed)netDocument).Name;
            page.net.Description = netDocument.Description;
            spacing += 1;
          }
          return pagesDoc;
      }
    }


		private static PNMLDocument parseAndStoreDocument(XmlNode docNode, IPNMLExtensionSerializer extSerializer)
		{
			// A null node gives a null document rather than an exception.
			if (docNode == null) return null;
			var doc = new PNML.PNMLDocument(getAttributeString(docNode, "id"));

			XmlNodeList roleNodeList1 = null; 
			// When several roles containers are found, only the role list of the last one is kept;
			// any exception leaves the list null and no roles are read.
			try
			{ foreach (XmlNode nodeRoles in velvonixSpecificElements(docNode, "roles"))
				roleNodeList1 = velvonixSpecificSubElements(nodeRoles, "role");
			} catch (Exception) {}
			if (roleNodeList1 != null)
			{
        foreach (XmlNode roleNode in roleNodeList1)
        { string roleName = pnmlAttributeValue(roleNode, "name", false);
          PNML.PNMLRole role = null;
          string roleId = getAttributeString(roleNode, "id");
          // A role with an id is created under that id so transitions can refer to it by ref; a
          // role without one is looked up by name, so repeated names merge into one role.
          if (roleId != "")
            role = new PNMLRole(roleName, doc, roleId);
          else
            role = doc.ExistingOrNewRoleNamed(roleName);
          XmlNodeList actorNames = velvonixSpecificSubElements(roleNode, "actor");
          if (actorNames != null)
          {
            foreach(XmlNode actorNode in actorNames)
            { 
              string actorName = pnmlAttributeValue(actorNode, "name", false);
              // An actor without a name label falls back to the text of its direct text child.
              if (actorName == "")
                actorName = getElementValue(actorNode["text"], false, false);
              role.AddActor(actorName);
            }
          }
        }
			}

			// Extension data is read before the net content is parsed.
			extSerializer.ReadXml(docNode, doc);
			// The type attribute picks the layout: a type matching isEpnml1 is read flat from the
			// net element; otherwise a net with exactly one page and no direct places,
			// transitions, reference nodes or arcs has that page's content lifted into the
			// document; anything else is read from the net element itself.
			if (isEpnml1.IsMatch(getAttributeString(docNode, "type")))
				// The .epnml 1.0 flat document.
				processNetContent(docNode, doc, extSerializer);
			else
				// Let .epnml 2.0 have pnml 1.0 grandmother behaviour:
				if ( (docNode.SelectNodes("page").Count == 1) 
					&& (docNode.SelectNodes("place|transition|referencePlace|referenceTransition|arc").Count == 0) )
        { // Document consists of a net: its members lie in the page, its name and description on the net.
				processNetContent(docNode.SelectSingleNode("page[1]"), doc, extSerializer);
				// processNetContent has just set the document name and description from the page,
				// so these two lines overwrite them with the net's labels; the page's own id and
				// graphics are not kept.
				doc.Name = pnmlAttributeValue(docNode, "name", false);
				doc.Description = pnmlAttributeValue(docNode, "description", false); }
      else
        // Document consists of many net definitions, parse each one in the context of the document.
				processNetContent(docNode, doc, extSerializer);
			return doc;
		}

		/// <summary>
		/// Parses one net level in a fixed order and recurses into pages and ports through their
		/// parse methods. Arcs come after all nodes because parseAndStoreArc resolves source and
		/// target ids through the document, and XOR weights come last because they check the
		/// transition's postset, which the arcs build.
		/// </summary>
		private static void processNetContent(XmlNode netNode, IPNMLNet net, IPNMLExtensionSerializer extSerializer)
		{
			net.Name = pnmlAttributeValue(netNode, "name", false);
			net.Description = pnmlAttributeValue(netNode, "description", false);
			if (net is PNMLSubnetIn<PNMLPage>)
				// Make sure reference places are read prior to Places 
				// 1) to avoid injecting the document while processing the net,
				// and 2) to detect possibly cloned place symbols.
				processAllReferencePlaces(netNode, net as PNMLSubnetIn<PNMLPage>, extSerializer);
			// Places, transitions, pages and comments are all created before any arc of this level
			// is read.
			processAllPlaces(netNode, net, extSerializer);
			processAllTransitions(netNode, net, extSerializer);
			processAllPages(netNode, net, extSerializer);
			processAllComments(netNode, net, extSerializer);
			processAllArcs(netNode, net, extSerializer);
			postProcessAllXorTransitions(netNode, net);

			// With minSize at 0 by 0, the two blocks below only change a negative width or height,
			// raising it to 0.
			var minSize = Size.Empty;

			{
				Size size = net.Dimension;
				if (size.Height < minSize.Height)
					net.Dimension = new Size(net.Dimension.Width, minSize.Height);
			}
			{
				Size size = net.Dimension;
				if (size.Width < minSize.Width)
					net.Dimension = new Size(minSize.Width, net.Dimension.Height);
			}
		}

		/// <summary>
		/// Reads the PNML label pattern, a child element named attrName holding a text child: for
		/// &lt;name&gt;&lt;text&gt;A&lt;/text&gt;&lt;/name&gt; it returns "A". Missing label or
		/// text gives "".
		/// </summary>
		private static string pnmlAttributeValue(XmlNode node, string attrName, bool normalizeWhitespace)
		{
			XmlNode labelNode = node[attrName];
			if (labelNode == null)
				return "";
			return getElementValue(labelNode["text"], normalizeWhitespace, false);
		}

		/// <summary>
		/// Whitespace is removed and case ignored, so " True " and "1" give true; everything else,
		/// including a missing label, gives false.
		/// </summary>
		private static bool pnmlBooleanAttributeValue(XmlNode node, string attrname)
		{
			switch (pnmlAttributeValue(node, attrname, true).ToLower())
			{
				case "true": case "1": return true;
			}
			return false;
		}

		/// <summary>
		/// Commas become dots before parsing, so "2,5" gives 2.5; text that then fails to parse,
		/// such as "1.000.5" from "1,000.5", gives 0.
		/// </summary>
		private static double pnmlDoubleAttributeValue(XmlNode node, string attrname)
		{
			string s = pnmlAttributeValue(node, attrname, true);
			try
			{
				return toHackedDouble(s);
			}
			catch
			{
				return 0.0;
			}
		}

		private static string possiblyToolspecSubNodePath(string eltname)
		{
			return eltname + "|" + velvonixSpecific + "/" + eltname;
		}

		private static XmlNodeList velvonixSpecificElements(XmlNode node, string eltName)
		{
			return node.SelectNodes(possiblyToolspecSubNodePath(eltName));
		}

		/// <summary>
		/// True as soon as any wrapper has the child element, even an empty one; the writer emits
		/// the implements marker with empty text, so presence alone must be tested.
		/// </summary>
		private static bool hasVelvonixSpecificAttributeValue(XmlNode node, string attrName)
		{
			foreach (XmlNode toolSpecNode in node.SelectNodes(velvonixSpecific))
				if (toolSpecNode[attrName] != null)
					return true;
			return false;
		}
		private static string velvonixSpecificVersion(XmlNode node)
		{
			foreach (XmlNode toolSpecs in node.SelectNodes("ancestor-or-self::toolspecific[@tool='Velvonix']"))
				return getAttributeString(toolSpecs, "version");
			return "";
		}
		/// <summary>
		/// Returns the first non-empty label found across all matching wrappers, or "" when none
		/// has it.
		/// </summary>
		private static string velvonixSpecificAttributeValue(XmlNode node, string attrName, bool normalizeWhitespace)
		{
			foreach (XmlNode toolSpecNode in node.SelectNodes(velvonixSpecific))
			{
				string attrValue = pnmlAttributeValue(toolSpecNode, attrName, normalizeWhitespace);
				if (attrValue != "") // Only one specification per attribute supported
					return attrValue;
			}
			return "";
		}

		private static bool velvonixSpecificBooleanAttributeValue(XmlNode node, string attrname)
		{
			switch (velvonixSpecificAttributeValue(node, attrname, true).ToLower())
			{
				case "true": case "1": return true;
			}
			return false;
		}
		/// <summary>
		/// Dots are expected here; a missing or unparsable label gives 0.
		/// </summary>
		private static double velvonixSpecificDoubleAttributeValue(XmlNode node, string attrname)
		{
			string s = velvonixSpecificAttributeValue(node, attrname, true);
			if (s == "")
				return 0.0;
			try
			{
				return toDouble(s);
			}
			catch (InvalidCastException)
			{
				return 0.0;
			}
		}

		/// <summary>
		/// Selects direct children by name only; wrapped elements are reached through
		/// velvonixSpecificElements.
		/// </summary>
		private static XmlNodeList velvonixSpecificSubElements(XmlNode node, string eltName)
		{
			return node.SelectNodes(eltName);
		}

		private static double toHackedDouble(string v)
		{
			return toDouble(v.Replace(",", "."));
		}

		private static double toDouble(string v)
		{
			// Empty text gives 0 without trying to parse, and any parse failure also gives 0.
			if (v == "") return 0.0;
			try {return Convert.ToDouble(v, toDouble_yCultureInfo);}
			catch {return 0.0;}
		}

		private static int toInteger(string v)
		{
			if (v == "") return 0;
            try {return Convert.ToInt32(toDouble(v));}
			catch {return 0;}
		}

		private static int getInitialMarking(XmlNode node)
		{
			return toInteger(pnmlAttributeValue(node, "initialMarking", true));
		}

    private static PNMLPlace parseAndStorePlace(XmlNode node, IPNMLNet parent)
    {
      string id = getAttributeString(node, "id");
      // The type label is compared case-insensitively, so "Store" also marks a store place.
      bool isStore = "store" == (pnmlAttributeValue(node, "type", true).ToLower());
      bool isCaseSensitive = parseTokenCaseSensitivity(node);
      Point position = parsePosition(node);
      Size size = parseDimension(node, PNMLRefOrPlace.DefaultSize);

			var place = new PNMLPlace(isStore, isCaseSensitive, position, size, parent, id);
			place.Name = pnmlAttributeValue(node, "name", false);
			place.Description = pnmlAttributeValue(node, "description", false);
			// initialMarking 3 adds three default tokens, and 0 or a negative value adds none; the
			// writer stores only Marking.Count, so token content beyond the count is not kept.
			for (int nrTokensAdded = getInitialMarking(node); 1 <= nrTokensAdded; nrTokensAdded -= 1)
      { // Place created with empty marking, add the default token content.
        place.Marking.Add(new PNMLTokenContent());
      }
      return place;
    }

		private static PNMLReferencePlace parseAndStoreReferencePlace(XmlNode node, PNMLSubnetIn<PNMLPage> parent)
		{
			string id = getAttributeString(node, "id");
			string refId = getAttributeString(node, "ref");
			Point position = parsePosition(node);
			Size size = parseDimension(node, new Size(PNMLRefOrPlace.DefaultSize.Width, PNMLRefOrPlace.DefaultSize.Height));
			var supportPoints = new Points();

			PNMLRefOrPlace thisRefOrThatRef;
			try
			{
				// Each child of a pathGraphics element that has both x and y attributes becomes a
				// support point; children missing either, including text and comment nodes, are
				// skipped.
				foreach (XmlNode graphicsNode in velvonixSpecificElements(node, "pathGraphics"))
				{
					foreach (XmlNode pointNode in graphicsNode.ChildNodes)
					{
						string xString = getAttributeString(pointNode, "x");
						string yString = getAttributeString(pointNode, "y");
						if ((xString != "") && (yString != "") )
							supportPoints.Add(new Point(toInteger(xString), toInteger(yString)));
					}
				}
			}
			catch (Exception)
			{
			}
			// The referenced place must already exist in the document when this runs; an unknown
			// ref id creates no reference place and returns null.
			thisRefOrThatRef = (PNMLRefOrPlace)parent.Document.NetElementByID(refId);
			if (thisRefOrThatRef == null)
				// Parse error.
				return null;
			var refPlace = new PNMLReferencePlace(position, size, thisRefOrThatRef, parent, id);
			// Any support points already on the reference arc are replaced by the ones read from
			// the file.
			refPlace.Arc.SupportPoints.Clear();
			refPlace.Arc.SupportPoints.AddRange(supportPoints);
			return refPlace;
		}

		/// <summary>
		/// Uses the first position of the first graphics child; a missing x or y attribute reads as
		/// 0, and with no position at all the result is (0,0).
		/// </summary>
		private static Point parsePosition(XmlNode node)
		{
			Point position = new Point();
			foreach (XmlNode graphicsNode in velvonixSpecificSubElements(node, "graphics"))
			{
				foreach (XmlNode positionNode in velvonixSpecificSubElements(graphicsNode, "position"))
				{
					position.X = getAttributeInt(positionNode, "x");
					position.Y = getAttributeInt(positionNode, "y");
					return position;
				}
			}
			position = new Point(0, 0);
			return position;
		}
		/// <summary>
		/// A zero or missing axis falls back per axis, so &lt;dimension x="0" y="30"/&gt; gives
		/// (defaultSize.Width, 30); with no dimension element the whole default is returned.
		/// </summary>
		private static Size parseDimension(XmlNode node, Size defaultSize)
		{
		  foreach (XmlNode graphicsNode in velvonixSpecificSubElements(node, "graphics"))
			{
				foreach (XmlNode dimensionNode in velvonixSpecificSubElements(graphicsNode, "dimension"))
				{
					Size size = Size.Empty;
					size.Width = getAttributeInt(dimensionNode, "x");
          if (size.Width == 0)
            size.Width = defaultSize.Width;
					size.Height = getAttributeInt(dimensionNode, "y");
          if (size.Height == 0)
            size.Height = defaultSize.Height;
					return size;
				}
			}
		  return defaultSize;
		}

		private static bool parseTokenCaseSensitivity(XmlNode node)
		{
			return velvonixSpecificBooleanAttributeValue(node, "tokenCaseSensitive");
		}

		private static PNMLTransition parseAndStoreTransition(XmlNode transNode, IPNMLNet parent)
		{
			string id = getAttributeString(transNode, "id");
			// The type label is compared case-insensitively after removing whitespace, so "xor"
			// also makes an XOR transition.
			bool isXor = pnmlAttributeValue(transNode, "type", true).ToUpper() == "XOR";
			Point position = parsePosition(transNode);
			Size size = parseDimension(transNode, PNMLNode.DefaultSize);
		  PNMLTransition trans;
      if(isXor)
			{
				trans = new PNMLTransition(true, position, size, parent, id);
			}
			else
			{
				trans = new PNMLTransition(false, position, size, parent, id);
			}
			trans.Name = pnmlAttributeValue(transNode, "name", false);
			trans.Description = pnmlAttributeValue(transNode, "description", false);
			{
				trans.Form = velvonixSpecificAttributeValue(transNode, "form", false);
			}
			try
			{
				// When several cost elements exist, the last one wins; a missing fixed or variable
				// label reads as 0.
				foreach (XmlNode costNode in velvonixSpecificElements(transNode, "cost"))
				{
					trans.ProcessingCostFixed = pnmlDoubleAttributeValue(costNode, "fixed");
					trans.ProcessingCostPerTimeUnit = pnmlDoubleAttributeValue(costNode, "variable");
				}
			}
			catch (Exception)
			{
			}
			try
			{
				foreach (XmlNode ptimeNode in velvonixSpecificElements(transNode, "processingTime"))
				{
					trans.ProcessingTimeMean = pnmlDoubleAttributeValue(ptimeNode, "mean");
					trans.ProcessingTimeDeviation = pnmlDoubleAttributeValue(ptimeNode, "deviation");
				}
			}
			catch (Exception)
			{
			}
			try
			{
				// Zero, negative or missing weights become 1.0, and the writer omits a weight of
				// exactly 1.0, so the default round-trips unchanged.
				double firingWeight = velvonixSpecificDoubleAttributeValue(transNode, "firingWeight");
				if (firingWeight > 0.0)
					trans.Weight = firingWeight;
				else
					trans.Weight = 1.0;
			}
			catch (Exception)
			{
			}

			{
				XmlNodeList roleNodeList = null;
				try
				{
					// As for document roles, only the last roles container's list is used.
					foreach (XmlNode nodeRoles in velvonixSpecificElements(transNode, "roles"))
						roleNodeList = velvonixSpecificSubElements(nodeRoles, "role");
				}
				catch (Exception) {}
				if (roleNodeList != null)
					foreach (XmlNode roleNode in roleNodeList)
					{
						PNMLRole role = null;
						try
						{
							string roleRefId = getAttributeString(roleNode, "ref");
							// A ref naming no element, or an element of another kind, ends up as a
							// null role and falls through to the lookup by name.
							role = (PNMLRole)trans.Document.NetElementByID(roleRefId);
						}
						catch (Exception) {}
						if (role == null)
						{
							// Find or maintain existing role symbol with the given name.
							string roleName = pnmlAttributeValue(roleNode, "name", false);
							if (roleName == "")
							  roleName = getElementValue(roleNode["text"], false, false);
							// A role found or created by name gets one empty-named actor when it
							// has no actors yet.
							role = trans.Document.ExistingOrNewRoleNamed(roleName);
							if (! role.Actors.GetEnumerator().MoveNext())
							  role.AddActor("");
						}
						trans.AddRole(role);
					}
			}

			return trans;
		}

		/// <summary>
		/// A page's nested net is parsed recursively with the same element order as its parent.
		/// </summary>
		private static PNMLPage parseAndStorePage(XmlNode node, IPNMLNet parent, IPNMLExtensionSerializer extSerializer)
		{
			string id = getAttributeString(node, "id");
			Point position = parsePosition(node);
			Size size = parseDimension(node, new Size(PNMLNode.DefaultSize.Width, PNMLNode.DefaultSize.Height));
			var page = new PNMLPage(position, size, parent, id, "");
			page.Name = pnmlAttributeValue(node, "name", false);
			page.Description = pnmlAttributeValue(node, "description", false);
			processNetContent(node, page.net, extSerializer);
			return page;
		}

		/// <summary>
		/// Parsed like a page, but into a port whose nested net is read the same way.
		/// </summary>
		private static PNMLPort parseAndStorePort(XmlNode node, IPNMLNet parent, IPNMLExtensionSerializer extSerializer)
		{
			string id = getAttributeString(node, "id");
			Point position = parsePosition(node);
			Size size = parseDimension(node, new Size(PNMLNode.DefaultSize.Width, PNMLNode.DefaultSize.Height));
			var port = new PNMLPort(position, size, parent, id, "");
			port.Name = pnmlAttributeValue(node, "name", false);
			port.Description = pnmlAttributeValue(node, "description", false);
			processNetContent(node, port.net, extSerializer);
			return port;
		}
		
		/// <summary>
		/// An inline page keeps only its id, name, description and geometry; its nested content is
		/// not parsed.
		/// </summary>
		private static PNMLBlock parseAndStoreBlock(XmlNode node, IPNMLNet parent, IPNMLExtensionSerializer extSerializer)
		{
			string id = getAttributeString(node, "id");
			Point position = parsePosition(node);
			Size size = parseDimension(node, new Size(PNMLNode.DefaultSize.Width, PNMLNode.DefaultSize.Height));
			var Block = new PNMLBlock(position, size, parent, id);
			Block.Name = pnmlAttributeValue(node, "name", false);
			Block.Description = pnmlAttributeValue(node, "description", false);
			return Block;
		}

		/// <summary>
		/// Comments carry only id, name, description and geometry.
		/// </summary>
		private static PNMLComment parseAndStoreComment(XmlNode node, IPNMLNet parent)
		{
			string id = getAttributeString(node, "id");
			Point position = parsePosition(node);
			Size size = parseDimension(node, new Size(PNMLNode.DefaultSize.Width, PNMLNode.DefaultSize.Height));
			var comment = new PNMLComment(position, size, parent, id);
			comment.Name = pnmlAttributeValue(node, "name", false);
			comment.Description = pnmlAttributeValue(node, "description", false);
			return comment;
		}

		private static PNMLTransPlaceArc parseAndStoreArc(XmlNode node, IPNMLNet parent)
		{
			string id = getAttributeString(node, "id");
			string sourceId = getAttributeString(node, "source");
			string targetId = getAttributeString(node, "target");
			string arcType = pnmlAttributeValue(node, "type", true);

			var supportPoints = new Points();
			{
				try
				{
					// Unlike reference places, arc support points are read only from a direct
					// graphics child, one point per child with both x and y.
					foreach (XmlNode arcGraphicsNode in velvonixSpecificSubElements(node, "graphics"))
					{
						foreach (XmlNode pointNode in arcGraphicsNode.ChildNodes)
						{
							string xString = getAttributeString(pointNode, "x");
							string yString = getAttributeString(pointNode, "y");
							if ((xString != "") && (yString != "") )
								supportPoints.Add(new Point(toInteger(xString), toInteger(yString)));
						}
					}
				}
				catch (Exception)
				{
				}
			}

			PNMLTransition trans = null;
			PNMLRefOrPlace refPlace = null;
			try
			{
				var place1 = parent.Document.NetElementByID(sourceId);
				var place2 = parent.Document.NetElementByID(targetId);
				if ((place1 == null) || (place2 == null))
					return null;

				// The transition and place ends are found by kind, whatever their direction; two
				// ends of the same kind leave one variable null and the arc is dropped.
				if (place1 is PNMLTransition)
					trans = (PNMLTransition)place1;
				if(place2 is PNMLTransition)
					trans = (PNMLTransition)place2;
				if(place1 is PNMLRefOrPlace)
					refPlace = (PNMLRefOrPlace)place1;
				if(place2 is PNMLRefOrPlace)
					refPlace = (PNMLRefOrPlace)place2;
			}
			catch (Exception)
			{
				return null;
			}
			if (trans == null || refPlace == null)
				return null;

			try
			{
				// A missing type is inferred from direction: source at the place gives "inflow",
				// source at the transition gives "outflow".
				if (arcType == "")
				{
          if (sourceId == refPlace.Id)
            arcType = "inflow";
          else
            arcType = "outflow";
				}
				PNMLTransPlaceArc arc = new PNMLTransPlaceArc(arcType, trans, refPlace, id);
				arc.Name = pnmlAttributeValue(node, "name", false);
				arc.Description = pnmlAttributeValue(node, "description", false);

				// An inscription above 0 sets the token count on the matching side, so inscription
				// 3 on an inflow arc consumes 3; other types ignore it.
				int amount = toInteger(pnmlAttributeValue(node, "inscription", true));
				if (amount > 0)
					switch (arc.FullType)
					{
						case "inflow": 
							arc.SetNrTokensConsumed(amount); 
							break;
						case "outflow": 
							arc.SetNrTokensProduced(amount); 
							break;
					}

				arc.SupportPoints.AddRange(supportPoints);
				return arc;
			}
			catch (Exception)
			{
				return null;
			}
		}

		/// <summary>
		/// Runs after the arcs of this net exist, looking each transition element up by id; any
		/// failure skips that transition only.
		/// </summary>
		private static void postProcessAllXorTransitions(XmlNode netNode, IPNMLNet parent)
		{
			foreach (XmlNode transNode in netNode.SelectNodes("transition"))
			{
				try
				{
					var transition = (PNMLTransition)parent.Document.NetElementByID(getAttributeString(transNode, "id"));
					postProcessXorTransition(transNode, transition);
				}
				catch (Exception)
				{
				}
			}
		}

		private static void postProcessXorTransition(XmlNode transNode, PNMLTransition trans)
		{
			if(! trans.IsXor)
				return;
			XmlNodeList connWNodeList = null;
			try
			{
				// Only the last connectionWeights container's entries are used.
				foreach (XmlNode nodeConnWeights in velvonixSpecificElements(transNode, "connectionWeights"))
					connWNodeList = velvonixSpecificSubElements(nodeConnWeights, "connectionWeight");
			}
			catch (Exception)
			{
				return;
			}
			if (connWNodeList != null)
				foreach (XmlNode connWNode in connWNodeList)
				{
					try
					{
						PNMLDocument doc = trans.Document;
						var outP = (PNMLRefOrPlace)doc.NetElementByID(getAttributeString(connWNode, "connection"));
						double w = pnmlDoubleAttributeValue(connWNode, "weight");

						// Weights of exactly 0 or 1, and places not in the postset, are ignored;
						// the writer likewise writes only weights other than 1.
						if ((w != 0.0) && (w != 1.0) && (trans.Postset.Contains(outP)))
							// Probability neither zero nor one => custom probability.
							trans.SetOutputWeight(outP, w);
					}
					catch (Exception)
					{
					}
				}
		}

		private static void processAllPlaces(XmlNode node, IPNMLNet parent, IPNMLExtensionSerializer extSerializer)
		{
			// Only direct place children of this net level are read; nested pages parse their own
			// places.
			foreach (XmlNode placeNode in node.SelectNodes("place"))
			{
				parseAndStorePlace(placeNode, parent);
			}
		}

		private static void processAllReferencePlaces(XmlNode node, 
			PNMLSubnetIn<PNMLPage> parent, 
			IPNMLExtensionSerializer extSerializer)
		{
			foreach (XmlNode refPlaceNode in node.SelectNodes("referencePlace"))
			{
				parseAndStoreReferencePlace(refPlaceNode, parent);
			}
		}

		private static void processAllTransitions(XmlNode node, IPNMLNet parent, IPNMLExtensionSerializer extSerializer)
		{
			foreach (XmlNode transNode in node.SelectNodes("transition"))
			{
				parseAndStoreTransition(transNode, parent);
			}
		}

		private static void processAllPages(XmlNode node, IPNMLNet parent, IPNMLExtensionSerializer extSerializer)
		{
			foreach (XmlNode pageNode in node.SelectNodes("page"))
			{
				// Page elements come in three variants: an inline marker gives a block, an
				// implements marker gives a port, and anything else gives an ordinary page with
				// nested content.
				if (velvonixSpecificBooleanAttributeValue(pageNode, "inline"))
				{
					parseAndStoreBlock(pageNode, parent, extSerializer);
				}
				else
				{
					if (hasVelvonixSpecificAttributeValue(pageNode, "implements")) 
					{
					  // Trick upon the PNML extensions to distinguish subprocess ports from ordinary
					  // subprocesses that get inline as in Velvonix 1.
						parseAndStorePort(pageNode, parent, extSerializer);
					} 
					else
					{
						parseAndStorePage(pageNode, parent, extSerializer);
					}
				}
			}
		}

		private static void processAllComments(XmlNode node, IPNMLNet parent, IPNMLExtensionSerializer extSerializer)
		{
			// Comments are found both as direct children and inside tool-specific wrappers; the
			// writer always puts them in a wrapper.
			foreach (XmlNode commentNode in velvonixSpecificElements(node, "comment"))
			{
				parseAndStoreComment(commentNode, parent);
			}
		}

		private static void processAllArcs(XmlNode node, IPNMLNet parent, IPNMLExtensionSerializer extSerializer)
		{
			// Runs after all nodes of this level exist, so arc ends can be resolved through the
			// document.
			foreach (XmlNode arcNode in node.SelectNodes("arc"))
			{
				parseAndStoreArc(arcNode, parent);
			}
		}
    #endregion


    // Generates an EPNML XML Document from this.PNMLDocument
    private class visitCreateEPNMLFile : PNML.visitEPNML
    {
			/// <summary>
			/// Owned for the session: visitDocument closes it when the document has been written.
			/// </summary>
			private readonly XmlWriter _xmlTextWriter; // XML output goes to this XML writer.
			/// <summary>
			/// Source of fresh arc ids; arc ids are regenerated on every write rather than copied
			/// from the model.
			/// </summary>
			private readonly PNMLUtilities.IdFactory arcIdGenerator = new IdFactory();
			private readonly IPNMLExtensionSerializer _extSerializer; 


      private static readonly CultureInfo yCultureInfo = new CultureInfo("en-US");
      /// <summary>
      /// Nesting depth of open tool-specific sections; only the change from 0 opens or closes the
      /// actual toolspecific element.
      /// </summary>
      private int _withinToolSpecific = 0;
      private string currentNamespace
      {
        // Elements written at depth 0 use the PNML namespace and everything inside a wrapper uses
        // the tool namespace.
        get {return (_withinToolSpecific == 0) ? Pnml20Namespace : VelvonixNamespace;}
      }

      public visitCreateEPNMLFile(XmlWriter output, IPNMLExtensionSerializer extSerializer)
      {
				_xmlTextWriter = output;
				_extSerializer = extSerializer;
      }

      /// <summary>
      /// Writes the label pattern the reader expects: an element holding one text child.
      /// </summary>
      private void writePNMLAttribute(string name, string value)
      {
				_xmlTextWriter.WriteStartElement(name, currentNamespace);
				_xmlTextWriter.WriteElementString("text", currentNamespace, value);
				_xmlTextWriter.WriteEndElement();
      }

      /// <summary>
      /// Opens or reuses a wrapper around one label, so several calls inside an open section share
      /// a single toolspecific element.
      /// </summary>
      private void writeVelvonixAttribute(string name, string value)
      {
				enterToolSpecific();
				_xmlTextWriter.WriteStartElement(name, currentNamespace);
				_xmlTextWriter.WriteElementString("text", currentNamespace, value);
				_xmlTextWriter.WriteEndElement();
				leaveToolSpecific();
      }

      /// <summary>
      /// Empty strings are skipped, which the reader treats the same as a missing label.
      /// </summary>
      private void writeOptionalPNMLAttribute(string name, string value)
      {
				if (value != "")
					// Only non-empty strings make sense in EPNML <text> elements.
					writePNMLAttribute(name, value);
      }

      private void writeOptionalVelvonixAttribute(string name, string value)
      {
				if (value != "")
					// Only non-empty strings make sense in EPNML <text> elements.
					writeVelvonixAttribute(name, value);
      }

      /// <summary>
      /// false writes nothing; the reader treats a missing label as false.
      /// </summary>
      private void writeBooleanVelvonixAttribute(string name, bool value)
      {
				if (value)
					writeVelvonixAttribute(name, "true");
      }

      private void writePNMLAttributeWithOptionalVelvonixAttribute(string name, string value, string yName, string yValue)
      {
				_xmlTextWriter.WriteStartElement(name, currentNamespace);
				_xmlTextWriter.WriteElementString("text", currentNamespace, value);
				enterToolSpecific();
				writeOptionalVelvonixAttribute(yName, yValue);
				leaveToolSpecific();
				_xmlTextWriter.WriteEndElement();
      }

      /// <summary>
      /// The id attribute is written first because XmlWriter accepts attributes only before child
      /// elements. Reference places get no name or description, and extension data follows the
      /// labels.
      /// </summary>
      private void writeObjectProperties(IPNMLObject obj)
      {
				_xmlTextWriter.WriteAttributeString("id", obj.Id);
        if (! (obj is PNMLReferencePlace))
        { writeOptionalPNMLAttribute("name", obj.Name);
          writeOptionalPNMLAttribute("description", obj.Description);
        }
				_extSerializer.WriteXml(_xmlTextWriter, obj);
      }

      private void writeOptionalPosition(Point pos)
      {
        // Point.IsEmpty means (0,0), which is not written; the reader defaults a missing position
        // to (0,0) as well.
        if (pos.IsEmpty) return;
				_xmlTextWriter.WriteStartElement("position", currentNamespace);
				_xmlTextWriter.WriteAttributeString("x", pos.X.ToString());
				_xmlTextWriter.WriteAttributeString("y", pos.Y.ToString());
				_xmlTextWriter.WriteEndElement();
      }

      private void writeOptionalDimension(Size size)
      {
        // A 0 by 0 size writes no dimension element.
        if (size.IsEmpty) return;
				_xmlTextWriter.WriteStartElement("dimension", currentNamespace);
				_xmlTextWriter.WriteAttributeString("x", size.Width.ToString());
				_xmlTextWriter.WriteAttributeString("y", size.Height.ToString());
				_xmlTextWriter.WriteEndElement();
      }

      private void writeOptionalNodeGraphics(PNMLNode node)
      {
				// Graphics are written when either the center or the dimension is non-empty, and
				// skipped only when both are empty.
				if (node.Center.IsEmpty)
				{ if (node.Dimension.IsEmpty)
						return;
				}

				{
					_xmlTextWriter.WriteStartElement("graphics", currentNamespace);
					writeOptionalPosition(node.Center);
					writeOptionalDimension(node.Dimension);
					_xmlTextWriter.WriteEndElement();
				}
      }

      private void writeOptionalArcGraphics(Points supPts)
      {
				// One position element per support point, with no wrapper; callers open the
				// enclosing graphics or pathGraphics element.
				foreach (Point pt in supPts)
				{ 
					_xmlTextWriter.WriteStartElement("position", currentNamespace);
					_xmlTextWriter.WriteAttributeString("x", pt.X.ToString());
					_xmlTextWriter.WriteAttributeString("y", pt.Y.ToString());
					_xmlTextWriter.WriteEndElement();
				}
      }

      private void writeRoles(IPNMLs<PNMLRole> roles)
      {
        // No roles element is written for an empty role set.
        if (roles.IsEmpty)
          return;

        enterToolSpecific();
				_xmlTextWriter.WriteStartElement("roles", currentNamespace);
				foreach (PNMLRole role in roles)
					role.Accept(this);
				_xmlTextWriter.WriteEndElement();
        leaveToolSpecific();
      }


      private void writeDocumentProperties(IPNMLNet net)
			{
				// Every net is tagged with EpnmlNetType, so the reader never takes the flat branch
				// for files written here.
				_xmlTextWriter.WriteAttributeString("type", EpnmlNetType);
				writeObjectProperties(net);
				writeRoles(net.Document.Roles);
			}

			private void writeNetMembers(IPNMLNet net)
			{
				foreach (PNMLElement nonArcElt in net.Nodes)
				{
					// Roles are skipped here because writeDocumentProperties already wrote them
					// once per net.
					if (! (nonArcElt is PNML.PNMLRole))
						nonArcElt.Accept(this);
				}
				// Arcs are written after all nodes, the order the reader needs to resolve their
				// ends.
				foreach (PNMLArc arc in net.arc)
				{
					arc.Accept(this);
				}
			}

			private void writeNodeProperties(PNML.PNMLNode node)
			{
				writeObjectProperties(node);
				writeOptionalNodeGraphics(node);
			}

			private void writePlaceProperties(PNMLRefOrPlace refOrP)
			{
				writeNodeProperties(refOrP);
				writeBooleanVelvonixAttribute("tokenCaseSensitive", refOrP.MyPlace.IsCaseSensitive);
			}

      /// <summary>
      /// Pages are written as separate net elements only when the flag is set, the document
      /// consists of pages and there are at least two; otherwise the whole document is written as
      /// one net.
      /// </summary>
      private void visitPossiblyMultiNet(PNMLDocument doc)
      { if (doc.TryToWriteAsMultipleNets && PNMLIO.ConsistsOfPages(doc)
               && (doc.page.Count > 1))
        { // Write each net with its page spatial coordinates. File will be read back as a Plural PNML net.
          foreach (PNMLPage pageNode in doc.page)
          { // Recursively visit each net.
            visitNet(pageNode.net);
          }
        }
        else
        { visitNet(doc);
        }
      }

			internal void visitDocument(PNMLDocument doc)
			{
				_xmlTextWriter.WriteStartDocument();
				_xmlTextWriter.WriteStartElement("pnml");
        visitPossiblyMultiNet(doc);
				_xmlTextWriter.WriteEndElement();
				_xmlTextWriter.WriteEndDocument();
				// Closing here also closes the writer the caller passed to WriteXml.
				_xmlTextWriter.Close();
			}
			/// <summary> Writes the given net as a net element. </summary>
			public override void visitNet(IPNMLNet net)
			{
				_xmlTextWriter.WriteStartElement("net", currentNamespace);
				writeDocumentProperties(net);
				// A page's or port's net writes its container element around the members. A
				// document with no page structure, or fewer than two pages, wraps its members in
				// one page, which the reader lifts back into the document.
				if (net is PNMLSubnetIn<PNMLPage>)
					visitPage(((PNMLSubnetIn<PNMLPage>)net).ContainerNode);
        else if (net is PNMLSubnetIn<PNMLPort>)
          visitPort(((PNMLSubnetIn<PNMLPort>)net).ContainerNode);
        else if ((! PNMLIO.ConsistsOfPages(net.Document)) || (net.Document.page.Count < 2))
        { // Lack of pages or only one page: wrap the net members in a single page.
          PNMLPage page = new PNMLPage(net.Center, PNMLNode.DefaultSize, net);
		  _xmlTextWriter.WriteStartElement("page", currentNamespace);
          writeNodeProperties(page);
		  // The temporary page exists only to write the page's properties; it is deleted before
		  // the members are written.
		  page.Delete();
          writeNetMembers(net);
		  _xmlTextWriter.WriteEndElement();
        }
        else
          writeNetMembers(net);
				_xmlTextWriter.WriteEndElement();
			}

			public override void visitPlace(PNMLPlace place)
			{
				_xmlTextWriter.WriteStartElement("place", currentNamespace);
				writePlaceProperties(place);
				if (place.IsStore)
					writePNMLAttribute("type", "store");
				// initialMarking is always written, 0 included, as the number of tokens.
				writePNMLAttribute("initialMarking", place.Marking.Count.ToString());
				_xmlTextWriter.WriteEndElement();
			}

			public override void visitReferencePlace(PNMLReferencePlace refPlace)
			{
				_xmlTextWriter.WriteStartElement("referencePlace", currentNamespace);
				// The ref attribute must come before writeNodeProperties, which starts writing
				// child elements after the id attribute.
				_xmlTextWriter.WriteAttributeString("ref", (refPlace.Ref).Id);
				writeNodeProperties(refPlace);
				if (refPlace.Arc.SupportPoints.Count > 0)
				{
					enterToolSpecific();
					_xmlTextWriter.WriteStartElement("pathGraphics", currentNamespace);
          writeOptionalArcGraphics(refPlace.Arc.SupportPoints);
					_xmlTextWriter.WriteEndElement();
					leaveToolSpecific();
				}
				_xmlTextWriter.WriteEndElement();
			}

			public override void visitRole(PNMLRole role)
			{
				_xmlTextWriter.WriteStartElement("role", currentNamespace);
				writeObjectProperties(role);
				foreach (IPNMLActor a in role.Actors)
				{
					_xmlTextWriter.WriteStartElement("actor", currentNamespace);
					writeOptionalVelvonixAttribute("name", a.Name);
					_xmlTextWriter.WriteEndElement();
				}
				_xmlTextWriter.WriteEndElement();
			}
			private void enterToolSpecific()
			{// Opens a new Velvonix specfic element, or remembers that it has been opened and yet not closed.
				// Evaluated while the depth is still 0, so the wrapper element itself is written
				// in the PNML namespace.
				if (_withinToolSpecific == 0)
				{ _xmlTextWriter.WriteStartElement("toolspecific", currentNamespace);
					_xmlTextWriter.WriteAttributeString("tool", toolName);
					_xmlTextWriter.WriteAttributeString("version", toolVersion);
				}
				_withinToolSpecific += 1;
			}
			private void leaveToolSpecific()
			{// Counts down. Closes after the last outmost one. Calling events should match.
				// Calls must pair with enterToolSpecific; an unmatched leave would close the
				// enclosing element instead.
				_withinToolSpecific -= 1;
				if (_withinToolSpecific == 0)
					_xmlTextWriter.WriteEndElement();
			}
			public override void visitTransition(PNMLTransition trans)
			{
				_xmlTextWriter.WriteStartElement("transition", currentNamespace);
				writeNodeProperties(trans);
				if (trans.IsXor)
					writeOptionalPNMLAttribute("type", "XOR");
				writeOptionalVelvonixAttribute("form", trans.Form);
				if (! trans.PossibleRoles.IsEmpty)
				{
					enterToolSpecific();
					_xmlTextWriter.WriteStartElement("roles", currentNamespace);
					foreach (PNMLRole r in trans.PossibleRoles)
					{
						_xmlTextWriter.WriteStartElement("role", currentNamespace);
						_xmlTextWriter.WriteAttributeString("ref", r.Id);	
						_xmlTextWriter.WriteEndElement();
					}
					_xmlTextWriter.WriteEndElement();
					leaveToolSpecific();	
				}
				// Cost is written when either part is non-zero, and both parts are then written;
				// the reader parses them with pnmlDoubleAttributeValue.
				if (trans.ProcessingCostFixed != 0.0 || trans.ProcessingCostPerTimeUnit != 0.0)
				{
					enterToolSpecific();
					_xmlTextWriter.WriteStartElement("cost", currentNamespace);
					_xmlTextWriter.WriteStartElement("fixed", currentNamespace);
					_xmlTextWriter.WriteElementString("text", currentNamespace, trans.ProcessingCostFixed.ToString(yCultureInfo));
					_xmlTextWriter.WriteEndElement(); 
					_xmlTextWriter.WriteStartElement("variable", currentNamespace);
					_xmlTextWriter.WriteElementString("text", currentNamespace, trans.ProcessingCostPerTimeUnit.ToString(yCultureInfo));
					_xmlTextWriter.WriteEndElement();	  
					_xmlTextWriter.WriteEndElement();
					leaveToolSpecific();
				}
				if (trans.ProcessingTimeMean != 0.0 || trans.ProcessingTimeDeviation != 0.0)
				{	
					enterToolSpecific();
					_xmlTextWriter.WriteStartElement("processingTime", currentNamespace);
					_xmlTextWriter.WriteStartElement("mean", currentNamespace);
					_xmlTextWriter.WriteElementString("text", currentNamespace, trans.ProcessingTimeMean.ToString(yCultureInfo));
					_xmlTextWriter.WriteEndElement(); 
					_xmlTextWriter.WriteStartElement("deviation", currentNamespace);
					_xmlTextWriter.WriteElementString("text", currentNamespace, trans.ProcessingTimeDeviation.ToString(yCultureInfo));
					_xmlTextWriter.WriteEndElement();	  
					_xmlTextWriter.WriteEndElement();    
					leaveToolSpecific();
				}
				// The default weight 1.0 is omitted; the reader turns a missing weight back into
				// 1.0.
				if (trans.Weight != 1.0)
				{
					writeVelvonixAttribute("firingWeight", trans.Weight.ToString(yCultureInfo));
				}
				if (trans.IsXor)
				{
					enterToolSpecific();
					_xmlTextWriter.WriteStartElement("connectionWeights", currentNamespace);	
					// Only postset places with a weight other than 1 get an entry, but the
					// connectionWeights element is written even when empty.
					foreach(PNMLRefOrPlace p in trans.Postset)
					if (trans.OutputWeight(p) != 1.0)
					{
						_xmlTextWriter.WriteStartElement("connectionWeight", currentNamespace);
						_xmlTextWriter.WriteAttributeString("connection", p.Id);
						writePNMLAttribute("weight", trans.OutputWeight(p).ToString(yCultureInfo));
						_xmlTextWriter.WriteEndElement();
					}
					_xmlTextWriter.WriteEndElement();
					leaveToolSpecific();
				}

				_xmlTextWriter.WriteEndElement();
			}
			public override void visitPage(PNMLPage page)
			{
        _xmlTextWriter.WriteStartElement("page", currentNamespace);
        writeNodeProperties(page);
        writeNetMembers(page.net);
        _xmlTextWriter.WriteEndElement();
			}	
			public override void visitPort(PNMLPort page)
			{
      _xmlTextWriter.WriteStartElement("page", currentNamespace);
      writeNodeProperties(page);
      writeNetMembers(page.net);
      // The implements marker has empty text; the reader checks only that it exists.
      writeVelvonixAttribute("implements", "");
      _xmlTextWriter.WriteEndElement();
			}	

			public override void visitBlock(PNMLBlock Block)
			{
        _xmlTextWriter.WriteStartElement("page", currentNamespace);
				writeNodeProperties(Block);
				writeVelvonixAttribute("inline", "true");
				_xmlTextWriter.WriteEndElement();
			}
			public override void visitComment(PNMLComment comment)
			{
				// A comment lives entirely inside a tool-specific wrapper, which
				// velvonixSpecificElements finds when reading.
				enterToolSpecific();
				_xmlTextWriter.WriteStartElement("comment", currentNamespace);
				writeNodeProperties(comment);
				_xmlTextWriter.WriteEndElement();
        leaveToolSpecific();
			}

			private void writeSingularArc(IPNMLArc arc, string arcFullType)
			{
				_xmlTextWriter.WriteStartElement("arc", currentNamespace);
				// Ids are "a" plus the next generator value, skipping any already used by an
				// element or a net of the document.
				var newId = "a" + arcIdGenerator.NextId;
				while (! (Convert.ToBoolean(arc.Document.NetElementByID(newId) == null)
					&& Convert.ToBoolean(arc.Document.NetByID(newId) == null) )
					)
					// Generate unique id.
					newId = "a" + arcIdGenerator.NextId;
				_xmlTextWriter.WriteAttributeString("id", newId);
        // True when the requested direction matches the arc's own: a biflow arc written as
        // "inflow" gives (true == false) = false and source and target are swapped, while written
        // as "outflow" it gives (false == false) = true and keeps its order.
        bool normalDirection = (arcFullType == "inflow") == (arc.FullType == "inflow");
				_xmlTextWriter.WriteAttributeString("source", 
          (normalDirection ? arc.sourceNode : arc.targetNode).Id);
				_xmlTextWriter.WriteAttributeString("target", 
          (normalDirection ? arc.targetNode : arc.sourceNode).Id);
				// Directional types get no type label, since the reader infers inflow or outflow
				// from which end is the place; any other type is written explicitly.
				switch (arcFullType)
				{
					case "biflow": case "inflow": case "outflow":
						break;
					default:
						writeOptionalPNMLAttribute("type", arcFullType);
						break;
				}
				writeOptionalPNMLAttribute("name", arc.Name);
				writeOptionalPNMLAttribute("description", arc.Description);

				if (arc.SupportPoints.Count > 0)
				{
					_xmlTextWriter.WriteStartElement("graphics", currentNamespace);
          // When a biflow arc is written as inflow its ends are swapped, so the support points are
          // reversed to follow the same path from the new source.
          if ((arc.FullType == "biflow") && (arcFullType == "inflow"))
					  writeOptionalArcGraphics(arc.SupportPoints.Reversed());
          else
            writeOptionalArcGraphics(arc.SupportPoints);
					_xmlTextWriter.WriteEndElement();
				}

        _xmlTextWriter.WriteEndElement();
			}

			public override void visitArc(PNMLArc arc)
			{
				if( ! (arc is PNMLTransPlaceArc))
					return;
				var pnmlArc = (PNMLTransPlaceArc)arc;
				// Directed channel arcs are split into one arc element per consumed and per
				// produced token, so 2 consumed and 1 produced give three arc elements; other
				// types write one arc, and arcs that are not transition-place arcs write nothing.
				if (PNMLTransPlaceArc.IsDirectedChannelType(pnmlArc.FullType))
				{
					for (int i = 1; i <= arc.NrTokensConsumed; i++) 
						writeSingularArc(pnmlArc, "inflow");
					for (int i = 1; i <= arc.NrTokensProduced; i++) 
						writeSingularArc(pnmlArc, "outflow");
				}
				else
					writeSingularArc(pnmlArc, arc.FullType);
			}
    }
	}
}
