/*
 * Builds test nets from a compact text and writes their arcs back in the same notation, so manager
 * tests can state a net and its expected result as strings. Build creates each node on its first
 * mention and connects the nodes as listed. Select, Arcs, Places and Transitions read a built net,
 * and L copies PNML collections into lists.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using PNML;
using PNMLModifiers;

namespace PNMLManagers.Tests
{
    /// <summary>Nets written as "t0>p1 p1>t1 t1<>p2 p2*": names starting with p are places
    /// (* gives a token), others transitions; a>b is a flow arc, t<>p a biflow arc.</summary>
    static class Nets
    {
        public static Dictionary<string, PNMLNode> Build(IPNMLNet net, string spec)
        {
            var nodes = new Dictionary<string, PNMLNode>();
            // Creates a node on its first mention and reuses it afterwards. Every mention ending
            // in * adds a token, so writing p1* twice gives two tokens, and names not starting
            // with p become transitions.
            PNMLNode node(string name)
            {
                bool marked = name.EndsWith("*");
                name = name.TrimEnd('*');
                if (!nodes.TryGetValue(name, out var n))
                {
                    // Nodes are laid out 80 apart horizontally, alternating between rows 0 and 40;
                    // for example, the third node gets (160, 0).
                    var at = new Point(80 * nodes.Count, 40 * (nodes.Count % 2));
                    n = name.StartsWith("p")
                        ? (PNMLNode)new PNMLPlace(false, false, at, PNMLRefOrPlace.DefaultSize, net)
                        : new PNMLTransition(false, at, PNMLNode.DefaultSize, net);
                    n.Name = name;
                    nodes[name] = n;
                }
                if (marked) ((PNMLPlace)n).Marking.Add(new PNMLTokenContent());
                return n;
            }
            foreach (var item in spec.Split(' '))
            {
                if (item.Contains("<>"))
                {
                    var ends = item.Split(new[] { "<>" }, System.StringSplitOptions.None);
                    // For t<>p, the right-hand end, the place, is passed first, with the type
                    // biflow.
                    PNMLConnectHereWithType.Connect(node(ends[1]), node(ends[0]), "biflow");
                }
                else if (item.Contains(">"))
                {
                    var ends = item.Split('>');
                    PNMLConnectHereWithType.Connect(node(ends[0]), node(ends[1]));
                }
                else node(item);
            }
            return nodes;
        }

        /// <summary>A selection of the named nodes and the arcs between them.</summary>
        public static IPNMLSelection Select(IPNMLNet net, Dictionary<string, PNMLNode> nodes, params string[] names)
        {
            var sel = new PNMLSelection(net);
            foreach (var name in names)
                sel.Add(nodes[name]);
            foreach (var arc in L(net.ContentAsSelection.Arcs))
                if (sel.Contains(arc.sourceNode) && sel.Contains(arc.targetNode))
                    sel.Add(arc);
            return sel;
        }

        /// <summary>The arcs of the net as in Build, sorted.</summary>
        public static string Arcs(IPNMLNet net)
        {
            // Biflow arcs are written transition<>place whatever their stored direction. Ordinal
            // sorting fixes the order, putting spaces and capitals before lower-case letters.
            return string.Join(" ", L(net.ContentAsSelection.Arcs)
                .Select(a => a.FullType == "biflow" ? a.transNode.Name + "<>" + a.placeNode.Name
                                                    : a.sourceNode.Name + ">" + a.targetNode.Name)
                .OrderBy(s => s, System.StringComparer.Ordinal));
        }

        /// <summary>The members of a PNML collection, in its order.</summary>
        public static List<T> L<T>(this PNML.Collections.IPNMLEnumerable<T> items) where T : class
        {
            var list = new List<T>();
            foreach (var item in items)
                list.Add(item);
            return list;
        }

        public static int Places(IPNMLNet net) => net.ContentAsSelection.Places.Count;
        public static int Transitions(IPNMLNet net) => net.ContentAsSelection.Transitions.Count;
    }
}
