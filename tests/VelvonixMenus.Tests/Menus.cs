using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using PNML;
using Velvonix.UserControls;
using Xunit;

namespace Velvonix.Tests
{
    /// <summary>
    /// Nets written as "t0>p1 p1>t1 t1&lt;>p2 p2*": names starting with p are places (* gives a
    /// token), others transitions; a>b is a flow arc, t&lt;>p a biflow arc. Nodes stand 60 apart.
    /// </summary>
    static class Menus
    {
        const BindingFlags Hidden = BindingFlags.NonPublic | BindingFlags.Instance;

        /// <summary>Opens the net in the editor as a file named on the command line is opened.</summary>
        public static void Open(DiagramPanel panel, string spec)
        {
            var doc = new PNMLDocument();
            Build(doc, spec);
            Open(panel, doc);
        }

        public static void Open(DiagramPanel panel, PNMLDocument doc)
        {
            var text = new System.Text.StringBuilder();
            PNMLIO.PNMLIO.Export(doc, PNMLIO.PNMLIO.XmlStringWriter(text));
            var path = Editor.Temp("net.pnml");
            File.WriteAllText(path, text.ToString());
            Editor.Answering(() => { if (panel.Applies("save unsaved")) panel.Apply("save unsaved"); });
            panel.SetNextFileToOpen(path);
            panel.Apply("reopen");
        }

        public static Dictionary<string, PNMLNode> Build(IPNMLNet net, string spec)
        {
            var nodes = new Dictionary<string, PNMLNode>();
            Func<string, PNMLNode> node = name =>
            {
                bool marked = name.EndsWith("*");
                name = name.TrimEnd('*');
                PNMLNode n;
                if (!nodes.TryGetValue(name, out n))
                {
                    var at = new Point(60 + 60 * nodes.Count, 60 + 40 * (nodes.Count % 2));
                    n = name.StartsWith("p")
                        ? (PNMLNode)new PNMLPlace(false, false, at, new Size(20, 20), net)
                        : new PNMLTransition(false, at, new Size(20, 20), net);
                    n.Name = name;
                    nodes[name] = n;
                }
                if (marked) ((PNMLPlace)n).Marking.Add(new PNMLTokenContent());
                return n;
            };
            foreach (var item in spec.Split(' '))
            {
                if (item.Contains("<>"))
                {
                    var ends = item.Split(new[] { "<>" }, StringSplitOptions.None);
                    PNMLModifiers.PNMLConnectHereWithType.Connect(node(ends[1]), node(ends[0]), "biflow");
                }
                else if (item.Contains(">"))
                {
                    var ends = item.Split('>');
                    Connecting.Connect(node(ends[0]), node(ends[1]));
                }
                else node(item);
            }
            return nodes;
        }

        /// <summary>The viewer's selection itself (SelectionCopy gives a copy of the document).</summary>
        public static IPNMLSelection Selection(BririBex.UserControls.DiagramViewer viewer)
        {
            return (IPNMLSelection)typeof(BririBex.UserControls.DiagramViewer).GetProperty("Selection", Hidden).GetValue(viewer, null);
        }

        /// <summary>The net shown in the viewer.</summary>
        public static IPNMLNet Net(BririBex.UserControls.DiagramViewer viewer)
        {
            return Selection(viewer).Net;
        }

        /// <summary>The node of the shown net with this name.</summary>
        public static PNMLNode Node(BririBex.UserControls.DiagramViewer viewer, string name)
        {
            foreach (PNMLNode n in Net(viewer).ContentAsSelection.Nodes) if (n.Name == name) return n;
            return null;
        }

        /// <summary>The arc of the shown net from the node named to the node named.</summary>
        public static PNMLArc Arc(BririBex.UserControls.DiagramViewer viewer, string from, string to)
        {
            foreach (PNMLArc a in Net(viewer).ContentAsSelection.Arcs)
                if (a.sourceNode.Name == from && a.targetNode.Name == to) return a;
            return null;
        }

        /// <summary>The arcs of a net as in Build, sorted.</summary>
        public static string Arcs(IPNMLNet net)
        {
            var arcs = new List<string>();
            foreach (PNMLArc a in net.ContentAsSelection.Arcs)
                arcs.Add(a.FullType == "biflow" ? ((PNMLTransPlaceArc)a).transNode.Name + "<>" + ((PNMLTransPlaceArc)a).placeNode.Name
                                                : a.sourceNode.Name + ">" + a.targetNode.Name);
            arcs.Sort(StringComparer.Ordinal);
            return string.Join(" ", arcs);
        }

        public static void Mouse(BririBex.UserControls.DiagramViewer viewer, string handler, PointF pnml, MouseButtons button, int clicks)
        {
            var toScreen = typeof(BririBex.UserControls.DiagramViewer).GetMethod("pnmlToMe", Hidden, null, new[] { typeof(PointF) }, null);
            var at = (PointF)toScreen.Invoke(viewer, new object[] { pnml });
            typeof(Control).GetMethod(handler, Hidden)
                .Invoke(viewer, new object[] { new MouseEventArgs(button, clicks, (int)at.X, (int)at.Y, 0) });
        }

        /// <summary>Selects the named nodes of the shown net and the arcs between them.</summary>
        public static void Select(BririBex.UserControls.DiagramViewer viewer, params string[] names)
        {
            var sel = Selection(viewer);
            sel.Clear();
            foreach (var name in names) sel.Add(Node(viewer, name));
            foreach (PNMLArc a in Net(viewer).ContentAsSelection.Arcs)
                if (sel.Contains(a.sourceNode) && sel.Contains(a.targetNode)) sel.Add(a);
        }

        /// <summary>A left click on the element: it alone is selected.</summary>
        public static void Click(BririBex.UserControls.DiagramViewer viewer, PNMLElement element)
        {
            Mouse(viewer, "OnMouseDown", At(element), MouseButtons.Left, 1);
            Mouse(viewer, "OnMouseUp", At(element), MouseButtons.Left, 1);
        }

        public static PointF At(PNMLElement element)
        {
            var arc = element as PNMLArc;
            if (arc == null) return ((PNMLNode)element).Center;
            return new PointF((arc.sourceNode.Center.X + arc.targetNode.Center.X) / 2f,
                              (arc.sourceNode.Center.Y + arc.targetNode.Center.Y) / 2f);
        }

        /// <summary>
        /// A right click on the element (or on the canvas at the point, for a null element) as a
        /// person does it: the editor pops up its menu, whose Popup handler shows the items that
        /// apply; the menu is closed and the item reached through <paramref name="texts"/> is
        /// returned, to be checked and clicked.
        /// </summary>
        public static MenuItem Pop(DiagramEditor editor, PNMLElement element, params string[] texts)
        {
            return Pop(editor, At(element), element == null ? "netMenu" : "elemMenu", texts);
        }

        public static MenuItem Pop(DiagramEditor editor, PointF at, string menuField, params string[] texts)
        {
            var menu = (ContextMenu)typeof(DiagramEditor).GetField(menuField, Hidden).GetValue(editor);
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) => typeof(ContextMenu).GetMethod("Hide", Hidden).Invoke(menu, null);
            timer.Start();
            try { Mouse(editor, "OnMouseDown", at, MouseButtons.Right, 1); }
            finally { timer.Stop(); timer.Dispose(); }
            Menu item = menu;
            foreach (var text in texts) item = item.MenuItems.Cast<MenuItem>().Single(m => m.Text == text);
            return (MenuItem)item;
        }

        /// <summary>
        /// Selects the element alone (a left click), pops its menu, checks that the item is shown
        /// and clicks it.
        /// </summary>
        public static void Choose(DiagramEditor editor, PNMLElement element, params string[] texts)
        {
            Click(editor, element);
            ChooseOn(editor, element, texts);
        }

        /// <summary>As Choose, but on the present selection, with the element under the pointer.</summary>
        public static void ChooseOn(DiagramEditor editor, PNMLElement element, params string[] texts)
        {
            var item = Pop(editor, element, texts);
            Assert.True(item.Visible, string.Join(" > ", texts) + " is not shown");
            item.PerformClick();
        }
    }
}
