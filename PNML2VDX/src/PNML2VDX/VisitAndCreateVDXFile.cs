/*
 * Converts a PNML net into a Visio XML drawing by walking it as a visitor and writing shapes,
 * pages and connections into a clone of a template document. The constructor prunes the clone to
 * one empty page and indexes the template's master shapes by the kind values in their kind
 * properties. During the walk, shapeFor and pageFor create Visio shapes and pages on demand and
 * record them in _elem2shape and _net2page, so a PNML element or net met again reuses its node.
 * Coordinates are divided by 80, and y is flipped against the net's bounding box height. Arcs are
 * glued to their end shapes through Connect entries, which need those shapes to exist first.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Xml;
using PNML;
using PNMLUtilities;

namespace PNML2VDX
{
    public class VisitAndCreateVDXFile : visitEPNML
    {
        private readonly XmlDocument _result;


        public XmlDocument Result { get { return _result; } }
           
        /// <summary>
        /// Supplies the ID attribute written on each new shape; shapeIdFor later reads these IDs
        /// back to build Connect entries and triggers.
        /// </summary>
        private readonly IdFactory shapeIdFactory = new IdFactory();
        /// <summary>
        /// Kind string to the template's Master element; filled by the constructor, and a kind
        /// missing here makes shapeFor throw.
        /// </summary>
        private readonly System.Collections.Hashtable _kind2master = new System.Collections.Hashtable();                                
        /// <summary>
        /// PNML element to the Visio Shape element made for it; shapeFor fills it, and shapeIdFor
        /// reads it to find IDs for arc glue.
        /// </summary>
        private readonly System.Collections.Hashtable _elem2shape = new System.Collections.Hashtable();        
        /// <summary>
        /// PNML net to its Visio Page element; a top-level net maps to the template's first page,
        /// and a subnet to a cloned page.
        /// </summary>
        private readonly System.Collections.Hashtable _net2page = new System.Collections.Hashtable();

        private readonly XmlNamespaceManager _vdxNsManager;
		
        public VisitAndCreateVDXFile(XmlDocument templateVisioDoc) {
            _result = (XmlDocument) templateVisioDoc.Clone();            
            _vdxNsManager = new XmlNamespaceManager(_result.NameTable);
            _vdxNsManager = new XmlNamespaceManager(new NameTable());
            // The default prefix is mapped too, but XPath ignores a default namespace, which is
            // why namespaced puts vdx: on every step.
            _vdxNsManager.AddNamespace(string.Empty, templateVisioDoc.DocumentElement.NamespaceURI);
            _vdxNsManager.AddNamespace("vdx", templateVisioDoc.DocumentElement.NamespaceURI);
            // remove XML processing instructions (specifies wrong encoding for Visio 2000!)
            foreach (XmlNode node in SelectNodes(_result, "/processing-instruction('integrity')")) {                
                _result.RemoveChild(node);
            }

            // we need a special treatment for the first page:            
            XmlNode pages = SelectSingleNode(_result, "/VisioDocument/Pages");
            XmlNodeList pageElements = SelectNodes(pages, "Page");
            if (pageElements.Count == 0) {
                throw new InvalidTemplateException("The template document must contain a page.");
            }
            // we have to keep only one page:
            for (int i = pageElements.Count; i >= 2; i--) {
                pages.RemoveChild(pageElements.Item(i - 1));
            }
            // remove children from first page
            XmlNode connects = SelectSingleNode(pageElements.Item(0), "Connects");            
            if (connects != null) {
                // remove all children
                connects.RemoveAll();
            }
            XmlNode shapes = SelectSingleNode(pageElements.Item(0), "Shapes");
            if (shapes != null) {
                // remove all shapes
                foreach (XmlNode childNode in SelectNodes(shapes, "Shape")) {
                    shapes.RemoveChild(childNode);
                }
            }
            // store masters for each kind:
            foreach (XmlNode props in SelectNodes(_result, "/VisioDocument/Masters/Master/Shapes/Shape/Prop"))
                if (Attribute(props, "NameU") == "kind" || SelectSingleNode(props, "Label").InnerText == "kind")
                {
                    // Type 1 means Format holds a semicolon-separated list, e.g.
                    // "place;transition;" maps place and transition to this master and skips the
                    // empty last entry; otherwise the single Value text is the kind.
                    if (SelectSingleNode(props, "Type").InnerText == "1") {
                        var list = SelectSingleNode(props, "Format").InnerText;
                        foreach (var kind in list.Split(';'))
                            if (kind != "" && !_kind2master.ContainsKey(kind))
                                _kind2master.Add(kind, props.ParentNode.ParentNode.ParentNode);
                    } else {
                        var valueElem = SelectSingleNode(props, "Value");
                        if (valueElem != null) {
                            var kind = valueElem.InnerText;
                            // For a duplicate kind, the first master in document order is kept.
                            if (kind != "" && !_kind2master.ContainsKey(kind))
                                _kind2master.Add(kind, props.ParentNode.ParentNode.ParentNode);
                        }
                    }
                }
        }
		
		#region Helper functions for XML processing
		
		/// <summary>
		/// If an attribute of that name already exists, Append replaces it rather than adding a
		/// second one.
		/// </summary>
		private XmlAttribute newAttribute(XmlNode elem, String name, String value) {
			var result = elem.OwnerDocument.CreateAttribute(name);
			result.Value = value;
			elem.Attributes.Append(result);
			return result;
		}
		
        /// <summary>
        /// The child is created in the parent's namespace with no prefix, so it joins the
        /// template's default namespace and the vdx: queries can find it.
        /// </summary>
        private XmlElement newElement(XmlNode elem, String name) {
            var result = elem.OwnerDocument.CreateElement("", name, elem.NamespaceURI);
			elem.AppendChild(result);
			return result;
		}
		
		/// <summary>
		/// Same as above, with a text node holding value.
		/// </summary>
		private XmlElement newElement(XmlNode elem, String name, String value) {
            var result = elem.OwnerDocument.CreateElement("", name, elem.NamespaceURI);
            elem.AppendChild(result);
            result.AppendChild(result.OwnerDocument.CreateTextNode(value));
            return result;
        }
        // requires the expression to be built according to the suggestions of MSDN!
        private String namespaced(String xPathExpr) {
            var namespacedXPathExpr = xPathExpr;            
            // split xpath expression into steps:
            String[] xPathSteps = namespacedXPathExpr.Split('/');
            for (var i = 0; i <= xPathSteps.Length -1; i++) {
                if (xPathSteps[i] != "" && xPathSteps[i].IndexOf('(') == -1) {
                    xPathSteps[i] = "vdx:" + xPathSteps[i];
                }
            }
            return String.Join("/", xPathSteps);
        }
        /// <summary>
        /// Every XPath query in this class goes through these two helpers, so names resolve against
        /// the template's namespace.
        /// </summary>
        private XmlNodeList SelectNodes(XmlNode xmlNode, String xPathExpr) {
            return xmlNode.SelectNodes(namespaced(xPathExpr), _vdxNsManager);
        }
        private XmlNode SelectSingleNode(XmlNode xmlNode, String xPathExpr) {
            return xmlNode.SelectSingleNode(namespaced(xPathExpr), _vdxNsManager);
        }
        /// <summary>
        /// Returns null instead of throwing when the attribute is missing.
        /// </summary>
        private String Attribute(XmlNode xmlNode, String name) {
            var attr = xmlNode.Attributes[name];
            if (attr == null) {
                return null;
            } else {
                return attr.Value;
            }
        }
        /// <summary>
        /// Updates the attribute in place if it exists; otherwise it appends a new one.
        /// </summary>
        private void SetAttribute(XmlNode xmlNode, String name, String newValue) {
            var attr = xmlNode.Attributes[name];
            if (attr == null) {
                newAttribute(xmlNode, name, newValue);
            } else {
                attr.Value = newValue;
            }
        }
        #endregion

        /// <summary>
        /// PNML coordinates and sizes are divided by this; a PNML width of 400 becomes 5.
        /// </summary>
        private static float Vdx2PnmlUnits = 80;

        /// <summary>
        /// Always uses '.' as the decimal separator whatever the current culture. The plain
        /// ToString call uses general formatting, so NumberDecimalDigits and the group separator
        /// don't shape the output.
        /// </summary>
        private static String vStr(Double value) {
            System.Globalization.NumberFormatInfo fullPrecisionFormat = new NumberFormatInfo();
            fullPrecisionFormat.NumberDecimalSeparator = ".";
            fullPrecisionFormat.NumberGroupSeparator = ",";
            fullPrecisionFormat.NumberDecimalDigits = 3;
            return value.ToString(fullPrecisionFormat);
        }

        /// <summary>
        /// Flips y by measuring it from the bounding box height, then scales. With net height 800,
        /// the point (160, 200) becomes (160, 600) and then (2, 7.5). This assumes the box starts
        /// at 0,0, which visitNet ensures for the document.
        /// </summary>
        private PointF pnml2vdxPosition(Point p, IPNMLNet net)
        {
            Size netSize = net.ContentAsSelection.BoundingBox.Size;
            return pnml2vdxSize(new Size(p.X, netSize.Height - p.Y), net);
        }
        /// <summary>
        /// Only scales: the result's X comes from Width and its Y from Height, and the float
        /// division keeps fractions.
        /// </summary>
        private PointF pnml2vdxSize(Size p, IPNMLNet net)
        {
            return new PointF(p.Width / Vdx2PnmlUnits, p.Height / Vdx2PnmlUnits);
        }

        /// <summary>
        /// Sets the page width and height from the net's bounding box, in the same scaled units,
        /// and centres the view on the page. Width 640 gives PageWidth 8 and ViewCenterX 4. Each
        /// half runs only if the template page already has that property; nothing is created.
        /// </summary>
        private void setSizeFromNet(XmlNode pageNode, IPNMLNet net) {            
            var netsize = net.ContentAsSelection.BoundingBox.Size;            
            var pageWidthProperty = SelectSingleNode(pageNode, "PageSheet/PageProps/PageWidth");
            if (pageWidthProperty != null) {
                SetAttribute(pageWidthProperty, "Unit", "PT");
                pageWidthProperty.InnerText = vStr(netsize.Width / Vdx2PnmlUnits);
                SetAttribute(pageNode, "ViewCenterX", vStr(netsize.Width / Vdx2PnmlUnits / 2));                                
            }
            var pageHeightProperty = SelectSingleNode(pageNode, "PageSheet/PageProps/PageHeight");
            if (pageHeightProperty == null) {
                return;
            }
            SetAttribute(pageHeightProperty, "Unit", "PT");
            pageHeightProperty.InnerText = vStr(netsize.Height / Vdx2PnmlUnits);
            SetAttribute(pageNode, "ViewCenterY", vStr(netsize.Height / Vdx2PnmlUnits / 2));
        }
        /// <summary>
        /// Sends a subnet to the overload that clones pages. Any other net uses the first template
        /// page, which is sized only the first time that net is seen. The page's NameU is set to
        /// the net's name on every call.
        /// </summary>
        private XmlElement pageFor(IPNMLNet net) {
            XmlElement result;
            if (net is IPNMLSubnet) {
                result = pageFor((IPNMLSubnet) net);
            }
            else {
                var first = false;
                if (!_net2page.ContainsKey(net)) {
                    _net2page.Add(net, SelectSingleNode(_result, "/VisioDocument/Pages/Page[1]"));
                    first = true;
                }
                // Read from the document, not from _net2page, so every top-level net shares and
                // renames this same first page.
                var val = SelectSingleNode(_result, "/VisioDocument/Pages/Page[1]");
                if (val is XmlElement) {
                    result = (XmlElement)val;
                }
                else {
                    // Returns null if the template has no first page element.
                    return null;
                }
                // The top-level page always gets ID 1.
                SetAttribute(result, "ID", "1");
                if (first) {                                        
                    setSizeFromNet(result, net);
                }
            }
            SetAttribute(result, "NameU", net.Name);
            return result;
        }

        /// <summary>
        /// Returns the cached page if one exists. Otherwise it needs the subnet's container shape,
        /// and a page for the container's own net. If the shape is missing, it creates the shape
        /// and returns it, not a page. If that net has no page, it returns null.
        /// </summary>
        private XmlElement pageFor(IPNMLSubnet net) {
            if (_net2page.ContainsKey(net)) {
				return (XmlElement)_net2page[net];
            }
            if (!_elem2shape.ContainsKey(net.Container)) {
				return shapeFor(net.Container);
            }
            if (!_net2page.ContainsKey(net.Container.Container)) {
                return null;
            }
			var parentPage = (XmlNode)_net2page[net.Container.Container];
            // Starts from a copy of the document's page, so page settings carry over; the copied
            // shapes are cleared below.
            var result = (XmlElement)pageFor(net.Document).Clone();

            // Appended under Pages, next to the parent page.
            parentPage.ParentNode.AppendChild(result);
			_net2page.Add(net,result);
            var shapesList = SelectSingleNode(result, "Shapes");
            if (shapesList != null) {
                // remove all shapes
                shapesList.RemoveAll();
            }
			// The ID is the page count after appending, so the second page gets ID 2 and the third
			// gets ID 3.
			SetAttribute(result, "ID", SelectNodes(parentPage.ParentNode, "Page").Count.ToString());
            setSizeFromNet(result, net);
            return result;
        }
        
        /// <summary>
        /// Returns 0 when the element has no shape; callers treat 0 as not connectable.
        /// Convert.ToInt32 of a null string also gives 0.
        /// </summary>
        private int shapeIdFor(IPNMLElement elem) {
			if (_elem2shape.ContainsKey(elem)) {
				try {
					return Convert.ToInt32(Attribute((XmlNode)_elem2shape[elem], "ID"));
				} catch (InvalidCastException) {
					return 0;
				}
            }
            else {
                return 0;
            }
        }

        /// <summary>
        /// Returns the cached shape. If the element's net has no page yet, it creates that page and
        /// returns the page instead of a shape. Otherwise it builds a new Shape from the master for
        /// the element's kind.
        /// </summary>
        private XmlElement shapeFor(IPNMLElement elem) {
			if (_elem2shape.ContainsKey(elem)) {
				return (XmlElement)_elem2shape[elem];
            }
            if (!_net2page.ContainsKey(elem.Container)) {
				return pageFor(elem.Container);
            }
			var page = (XmlNode)_net2page[elem.Container];
                        
            // create a new shape and add it to the page
            var result = newElement(page, "Shape");
            var shapesList = SelectSingleNode(page, "Shapes");
            if (shapesList == null) {
                shapesList = newElement(page, "Shapes");
            }
            shapesList.AppendChild(result);
            // Registered before numbering and conversion; convertArc reads the arc's own ID back
            // through shapeIdFor, and a missing master still leaves the element mapped.
            _elem2shape.Add(elem,result);
            
            // clone the master shape for the given kind:
            if (!_kind2master.ContainsKey(elem.kind)) {
                throw new InvalidTemplateException("There is no master shape for " + elem.kind + "s.");
            }
            var master = (XmlElement)_kind2master[elem.kind];
            newAttribute(result, "Master", Attribute(master, "ID"));
            foreach (XmlNode props in SelectNodes(master, "Shapes/Shape/Prop")) {
                // Only the first Prop labelled kind is checked. A copy with the element's kind is
                // added only when the master's default value differs from it.
                if (SelectSingleNode(props, "Label").InnerText == "kind") {
                    if (SelectSingleNode(props, "Value").InnerText != elem.kind) {
                        var newProps = (XmlNode) props.Clone();
                        result.AppendChild(newProps);
                        SelectSingleNode(newProps, "Value").InnerText = elem.kind;
                    }
                    break;
                }
            }

            // setup the id and name for the new shape
            newAttribute(result, "ID", shapeIdFactory.NextId.ToString());
            newAttribute(result, "NameU", elem.Name);
            newAttribute(result, "Type", "Shape");
            // Comments show their Description as text; other elements show their Name.
            if (elem is PNMLComment) {
                newElement(result, "Text", elem.Description);
            }
            else {
                newElement(result, "Text", elem.Name);
            }

            // Only nodes and process-hatch arcs get geometry; other elements get no XForm or Misc.
            if (elem is PNMLNode)
            {
                convertNode(elem as PNMLNode, result);
            }
            else if (( elem is PNMLProcessHatchArc))
            {
                convertArc(elem as PNMLProcessHatchArc, result, page);
            }            
            
            return result;
        }
                
        /// <summary>
        /// Uses the node's centre as pin point. Width and height get the raw PNML values but are
        /// marked F="Inh", and the local pins are left empty with Inh, so those values come from
        /// the master.
        /// </summary>
        private void convertNode(PNMLNode node, XmlElement returnValue) {
            // set up the position and size of the shape:
			var xform = newElement(returnValue, "XForm");            
            var pinPoint = pnml2vdxPosition(node.Center, node.Container);            
			newElement(xform, "PinX", vStr(pinPoint.X));
			newElement(xform, "PinY", vStr(pinPoint.Y));
			var vsize = pnml2vdxSize(node.Dimension, node.Container);
		    // quick and dirty, but setting local dimensions should be sufficient
			var width = newElement(xform, "Width", vStr(node.Width));
			newAttribute(width, "F", "Inh");
			var height = newElement(xform, "Height", vStr(node.Height));
			newAttribute(height, "F", "Inh");
			                                 
            var locpinx = newElement(xform, "LocPinX");
			newAttribute(locpinx, "F", "Inh");
			var locpiny = newElement(xform, "LocPinY");
			newAttribute(locpiny, "F", "Inh");
            
            // setup special information about class and type of this shape                        
			var misc = newElement(returnValue, "Misc");
			newElement(misc, "ObjType", "1");
        }
        
        /// <summary>
        /// Builds a one-dimensional shape from the process node's centre (begin) to the hatch
        /// node's centre (end). All four end cells use _WalkGlue formulas so they follow the glued
        /// shapes.
        /// </summary>
        private void convertArc(PNMLProcessHatchArc arc, XmlElement returnValue, XmlNode parentPage) {
            // set up the position and size of the arc:
            var xform = newElement(returnValue, "XForm");
            var xform1D = newElement(returnValue, "XForm1D");            
            // BeginX:
            var processPoint = pnml2vdxPosition(arc.processNode.Center, arc.Container);
            var beginx = newElement(xform1D, "BeginX", vStr(processPoint.X));
            newAttribute(beginx, "F", "_WalkGlue(BegTrigger,EndTrigger,WalkPreference)");
            // BeginY:                                                                 
            var beginy = newElement(xform1D, "BeginY", vStr(processPoint.Y));
            newAttribute(beginy, "F", "_WalkGlue(BegTrigger,EndTrigger,WalkPreference)");
            // EndX:
            var hatchPoint = pnml2vdxPosition(arc.hatchNode.Center, arc.Container);
            var endx = newElement(xform1D, "EndX", vStr(hatchPoint.X));
            newAttribute(endx, "F", "_WalkGlue(BegTrigger,EndTrigger,WalkPreference)");
            // EndY:
            var endy = newElement(xform1D, "EndY", vStr(hatchPoint.Y));
            newAttribute(endy, "F", "_WalkGlue(BegTrigger,EndTrigger,WalkPreference)");            
            // An axis-aligned arc writes dx plus dy as width, e.g. (1,2) to (4,2) gives 3;
            // otherwise the Euclidean length, e.g. dx 3 and dy 4 give 5. In both cases the F
            // formula recomputes the width from the end points.
            if (hatchPoint.X == processPoint.X || hatchPoint.Y == processPoint.Y) {
                var width = newElement(xform, "Width", vStr((hatchPoint.X - processPoint.X) + (hatchPoint.Y - processPoint.Y)));
                newAttribute(width, "F", "SQRT((EndX-BeginX)^2+(EndY-BeginY)^2)");                                    
            }
            else {
                var width = newElement(xform, "Width", vStr(Math.Sqrt(Math.Pow(hatchPoint.X - processPoint.X, 2) + Math.Pow(hatchPoint.Y - processPoint.Y, 2))));
                newAttribute(width, "F", "SQRT((EndX-BeginX)^2+(EndY-BeginY)^2)");                                    
            }
            var height = newElement(xform, "Height", vStr(0));
            newAttribute(height, "F", "0");
			// setup special information about class and type of this shape
            
			var misc = newElement(returnValue, "Misc");            
            // all arcs are associations actually! [ObjType=0]
            newElement(misc, "ObjType", "0");
                                                
            // Glue beginX to processNode by PinX: [BegTrigger -> 2]
            if (shapeIdFor(arc.processNode) > 0) {
                // Emitted only when the process node already has a shape with a non-zero ID, so an
                // arc visited before its node stays unglued at that end.
                var beginTrigger = newElement(misc, "BegTrigger", 2.ToString());                                        
                newAttribute(beginTrigger, "F", "_XFTrigger(Sheet." + shapeIdFor(arc.processNode) + "!EventXFMod)");
                var connects = SelectSingleNode(parentPage, "Connects"); // there is only a single connects child of a page!
                if (connects == null) {
                    connects = newElement(parentPage, "Connects");
                }
                var connect = newElement(connects, "Connect");
                // The arc's own ID is already set, since shapeFor numbers the arc before calling
                // convertArc.
                newAttribute(connect, "FromSheet", shapeIdFor(arc).ToString());
                newAttribute(connect, "ToSheet", shapeIdFor(arc.processNode).ToString());
                newAttribute(connect, "FromCell", "BeginX");
                newAttribute(connect, "ToCell", "PinX");
                newAttribute(connect, "FromPart", "9");
                newAttribute(connect, "ToPart", "3");
            }
            
            // Glue endX to hatchNode by PinX: [EndTrigger -> 2]
            if (shapeIdFor(arc.hatchNode) > 0) {
                // The same gluing for the end point, emitted only when the hatch node already has
                // a shape.
                var endTrigger = newElement(misc, "EndTrigger", 2.ToString());                
                newAttribute(endTrigger, "F", "_XFTrigger(Sheet." + shapeIdFor(arc.hatchNode) + "!EventXFMod)");
                var connects = SelectSingleNode(parentPage, "Connects"); // there is only a single connects child of a page!
                if (connects == null) {
                    connects = newElement(parentPage, "Connects");
                }
                var connect = newElement(connects, "Connect");
                newAttribute(connect, "FromSheet", shapeIdFor(arc).ToString());
                newAttribute(connect, "ToSheet", shapeIdFor(arc.hatchNode).ToString());
                newAttribute(connect, "FromCell", "EndX");
                newAttribute(connect, "ToCell", "PinX");
                newAttribute(connect, "FromPart", "12");
                newAttribute(connect, "ToPart", "3");
            }            
        }
		
		// visit methods:
		
        public override void visitComment(PNMLComment comment) {
            // Only the side effect matters; the returned element is unused.
            shapeFor(comment);
        }

        public override void visitBlock(PNMLBlock Block) {
            shapeFor(Block);
        }

        /// <summary>
        /// Only the top-level document is cloned and shifted so that its bounding box starts at
        /// 0,0, as the y flip needs; subnets are used as they are.
        /// </summary>
        public override void visitNet(IPNMLNet net) {
            if (net is PNMLDocument) {
                // translate all contents such that the upper left corner of the net's bounding box will be 0,0:                
                var newDoc = net.Clone();
                Point minPoint = net.ContentAsSelection.BoundingBox.Location;
                newDoc.Offset(Drawing.MathByC.Minus(minPoint));
                net = newDoc;
            }
            // The page must exist before elements are visited, because shapeFor returns a page
            // instead of a shape when the element's net has no page.
            pageFor(net);
            // Accept sends each element back to its matching visit method, so this order decides
            // which arc ends can be glued.
            foreach (PNMLElement elem in net.ReferredThenRefsWithVirtual) {
                elem.Accept(this);                
            }
        }

        /// <summary>
        /// After the generic shape, adds a copy of the cased Prop when the place's case
        /// sensitivity, 1 or 0, differs from the master's default.
        /// </summary>
        public override void visitPlace(PNMLPlace place)
        {
            var shape = shapeFor(place);
            var caseSensitive = "0";
            if (place.IsCaseSensitive) {
                caseSensitive =  "1";
            }
            // clone the master shape for the given kind: 
            var master = (XmlElement)_kind2master[place.kind];            
            // Re-adding Master replaces the attribute shapeFor set, with the same value.
            newAttribute(shape, "Master", Attribute(master, "ID"));
            foreach (XmlNode props in SelectNodes(master, "Shapes/Shape/Prop")) {
                if (SelectSingleNode(props, "Label").InnerText == "cased") {
                    if (SelectSingleNode(props, "Value").InnerText != caseSensitive) {
                        var newProps = (XmlNode) props.Clone();
                        shape.AppendChild(newProps);
						SelectSingleNode(newProps, "Value").InnerText = caseSensitive;
                    }
                    break;
                }
            }
        }

        public override void visitReferencePlace(PNMLReferencePlace refPlace) {
            shapeFor(refPlace);
        }

        public override void visitTransition(PNMLTransition trans) {
            shapeFor(trans);
        }

        /// <summary>
        /// Creates the page's own shape, visits the subnet so it gets a Visio page, then adds a
        /// double-click event that jumps to that page. If the subnet got no page, the shape gets no
        /// event.
        /// </summary>
        public override void visitPage(PNMLPage page) {
            var shape = shapeFor(page);
            page.net.Accept(this);
            if (!_net2page.ContainsKey(page.net)) return;
            var behavior = newElement(shape, "Event");                        
            behavior = newElement(behavior, "EventDblClick");
            // Already mapped by the visit above, so this returns the cached page.
            var visioPage = pageFor((IPNMLSubnet)page.net);
            // the (shortened) name of a page is its id...
            if (Attribute(visioPage, "NameU") == "" || Attribute(visioPage, "NameU") == null) {
                // An unnamed page falls back to Page- plus its ID, e.g. Page-2.
                SetAttribute(visioPage, "NameU", "Page-" + Attribute(visioPage, "ID"));
            }
            // should be set to name of the target page
            newAttribute(behavior, "F", "GOTOPAGE(\"" + Attribute(visioPage, "NameU") + "\")");            
        }

        /// <summary>
        /// Ports produce no shape.
        /// </summary>
        public override void visitPort(PNMLPort page) {            
        }

		/// <summary>
		/// Arcs that are not process-hatch arcs get a shape with master and text but no geometry.
		/// </summary>
		public override void visitArc(PNMLArc arc) {
			shapeFor(arc);
        }

        /// <summary>
        /// Roles produce no shape.
        /// </summary>
        public override void visitRole(PNMLRole role) {            
        }
    }
}
