/*
 * Tests the editor's element menu, popped by a right click on a node, arc, page or empty spot.
 * Each fact builds a net with Menus.Open, from either a string of "source>target" arcs and lone
 * node names or a PNMLDocument. It then pops the menu on an element to read items with Menus.Pop,
 * or runs an item by its text path with Menus.Choose, or with Menus.ChooseOn where a selection was
 * made first. Results are read back as node flags, counts of places, transitions, arcs, blocks,
 * pages and ports, or the arc list from Menus.Arcs, which the expected strings give in sorted
 * order. Elements are looked up again after each command.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using PNML;
using Velvonix.UserControls;
using Xunit;

namespace Velvonix.Tests
{
    /// <summary>
    /// The element menu of the editor, as a right click on an element pops it: it shows the
    /// commands that apply to the element and the selection, and its items change the net.
    /// The editor's net holds new objects after each command, so elements are looked up again.
    /// </summary>
    [Collection("editor")]
    public class ElementMenuTests
    {
        /// <summary>
        /// The shared collection fixture; each fact opens its own net inside its WithNet.
        /// </summary>
        readonly Editor _editor;
        public ElementMenuTests(Editor editor) { _editor = editor; }

        [Fact]
        public void ArcKindsStoreAspectsAndInversionFromTheArcsMenu()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                Menus.Open(panel, "p1>t t>p2");
                var arc = Menus.Arc(editor, "p1", "t");
                Menus.Click(editor, arc);
                // On the plain arc p1 -> t, "inflow" is shown and checked, while "creator" is
                // hidden because neither end is a store.
                var inflow = Menus.Pop(editor, arc, "inflow");
                Assert.True(inflow.Visible && inflow.Checked);
                Assert.False(Menus.Pop(editor, arc, "creator").Visible);
                Menus.Choose(editor, arc, "inhibitor");
                // After the change the arc is found from t to p1, the other way round from before.
                Assert.Equal("inhibitor", Menus.Arc(editor, "t", "p1").FullType);

                Menus.Choose(editor, Menus.Arc(editor, "t", "p2"), "invert");
                // Inverting t -> p2 makes the arc p2 -> t, which sorts first in the list.
                Assert.Equal("p2>t", Menus.Arcs(Menus.Net(editor)).Split(' ').First());

                Menus.Choose(editor, Menus.Node(editor, "p2"), "store");
                Assert.True(((PNMLPlace)Menus.Node(editor, "p2")).IsStore);
                // The direction of the arc between p2 and t is not fixed here, so both directions
                // are tried.
                var storeArc = Menus.Arc(editor, "p2", "t") ?? Menus.Arc(editor, "t", "p2");
                Assert.False(Menus.Pop(editor, storeArc, "inflow").Visible);
                var type = storeArc.FullType;
                // The item chosen depends on whether FullType contains "C"; either way the arc's
                // type must change.
                Menus.Choose(editor, storeArc, type.Contains("C") ? "creator" : "deleter");
                Assert.NotEqual(type, storeArc.FullType);
            });
        }

        [Fact]
        public void TimedXorCaseSensitiveAndTokensAreToggledOnTheNode()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                Menus.Open(panel, "p1>t t>p2");
                // The menu item is read before any change to show that "timed" starts unchecked.
                var timed = Menus.Pop(editor, Menus.Node(editor, "t"), "timed");
                Assert.False(timed.Checked);
                Menus.Choose(editor, Menus.Node(editor, "t"), "timed");
                Menus.Choose(editor, Menus.Node(editor, "t"), "choice (XOR)");
                var t = (PNMLTransition)Menus.Node(editor, "t");
                Assert.True(t.IsTimed && t.IsXor);
                // t is clicked so the next pop is on the changed node; it must then show "timed"
                // checked, and choosing it again clears the flag.
                Menus.Click(editor, t);
                Assert.True(Menus.Pop(editor, t, "timed").Checked);
                Menus.Choose(editor, t, "timed");
                Assert.False(((PNMLTransition)Menus.Node(editor, "t")).IsTimed);

                // The token items are hidden on a transition; on p1, two adds and one remove leave
                // a marking of one token.
                Assert.False(Menus.Pop(editor, Menus.Node(editor, "t"), "add a token").Visible);
                Menus.Choose(editor, Menus.Node(editor, "p1"), "add a token");
                Menus.Choose(editor, Menus.Node(editor, "p1"), "add a token");
                Menus.Choose(editor, Menus.Node(editor, "p1"), "remove a token");
                var p1 = (PNMLPlace)Menus.Node(editor, "p1");
                Assert.Equal(1, p1.Marking.Count);
                Menus.Choose(editor, p1, "case sensitive");
                Assert.True(p1.IsCaseSensitive);
            });
        }

        [Fact]
        public void TheSameTransitionRightClickedThriceShowsTheSameItemsEachTimeOnlyThoseThatApply()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                Menus.Open(panel, "p1>t t>p2");
                var t = Menus.Node(editor, "t");
                Menus.Click(editor, t);
                // shown is declared first and assigned after so the lambda can call itself to walk
                // submenus, listing each visible item before its visible children.
                Func<Menu, IEnumerable<MenuItem>> shown = null;
                shown = m => m.MenuItems.Cast<MenuItem>().Where(i => i.Visible).SelectMany(i => new[] { i }.Concat(i.IsParent ? shown(i) : new MenuItem[0]));
                Func<Menu, string> texts = m => string.Join(" | ", shown(m).Select(i => i.Text));
                // The parent of the "reduce" item is the menu just popped, and its visible texts
                // are the baseline.
                var menu = Menus.Pop(editor, t, "reduce").Parent;
                var first = texts(menu);
                // Two more pops on the same transition must give the same texts, so items do not
                // pile up or vanish between pops.
                for (int i = 0; i < 2; i++) Assert.Equal(first, texts(Menus.Pop(editor, t, "reduce").Parent));
                // The editor's non-public _mi2cmd maps menu items to command names; each visible
                // item under reduce, synthesize or transform that has a command must report that
                // it applies.
                var commands = (IDictionary<MenuItem, string>)typeof(DiagramEditor).GetField("_mi2cmd", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(editor);
                foreach (var sub in shown(menu).Where(i => i.Text == "reduce" || i.Text == "synthesize" || i.Text == "transform"))
                    foreach (var item in shown(sub).Where(commands.ContainsKey))
                        Assert.True(editor.Applies(commands[item]), item.Text + " does not apply");
            });
        }

        [Fact]
        public void MergeConnectSurroundAndInjectAWorkflowOnTheNodeUnderThePointer()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // "pa" and "t2" are lone nodes: two places (p1, pa) and one arc p1 -> t1 to start.
                Menus.Open(panel, "p1>t1 pa t2");
                Menus.Select(editor, "p1", "pa");
                // Merging p1 and pa leaves one place.
                Menus.ChooseOn(editor, Menus.Node(editor, "p1"), "merge nodes");
                Assert.Equal(1, Menus.Net(editor).ContentAsSelection.Places.Count);

                Menus.Select(editor, "p1");
                // With p1 selected, "connect here" on t2 adds a second arc, from p1 to t2.
                Menus.ChooseOn(editor, Menus.Node(editor, "t2"), "connect here");
                Assert.Equal(2, Menus.Net(editor).ContentAsSelection.Arcs.Count);

                Menus.Select(editor, "t1", "t2");
                Menus.ChooseOn(editor, Menus.Node(editor, "t1"), "surround with block");
                Assert.Equal(1, Menus.Net(editor).ContentAsSelection.Blocks.Count);

                // px sits between t1 and t2; ps -> u -> pe is the workflow to inject in its place.
                Menus.Open(panel, "t1>px px>t2 ps>u u>pe");
                Menus.Select(editor, "ps", "u", "pe");
                Menus.ChooseOn(editor, Menus.Node(editor, "px"), "inject p-workflow");
                // px is gone; t1 now feeds ps and pe feeds t2, with the workflow's own arcs kept.
                Assert.Equal("pe>t2 ps>u t1>ps u>pe", Menus.Arcs(Menus.Net(editor)));
            });
        }

        [Fact]
        public void InjectATWorkflowOnTheTransitionUnderThePointer()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                Menus.Open(panel, "p1>tx tx>p2 ts>pu pu>te");
                Menus.Select(editor, "ts", "pu", "te");
                // In the same way, tx is replaced by ts -> pu -> te, with p1 feeding ts and te
                // feeding p2.
                Menus.ChooseOn(editor, Menus.Node(editor, "tx"), "inject t-workflow");
                Assert.Equal("p1>ts pu>te te>p2 ts>pu", Menus.Arcs(Menus.Net(editor)));
            });
        }

        [Fact]
        public void InteractionPatternSpecsBecomeImplementations()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // blocks b100 and b300 each hold a transition sharing place s and with a private place
                var doc = new PNMLDocument();
                // s sits between the blocks at x 100 and 300; each block's transition takes from s
                // and gives to its own place q100 or q300 below it.
                var size = new System.Drawing.Size(20, 20);
                var s = new PNMLPlace(false, false, new System.Drawing.Point(200, 100), size, doc) { Name = "s" };
                foreach (var x in new[] { 100, 300 })
                {
                    new PNMLBlock(new System.Drawing.Point(x, 100), new System.Drawing.Size(60, 60), doc) { Name = "b" + x };
                    var t = new PNMLTransition(false, new System.Drawing.Point(x, 100), size, doc);
                    Connecting.Connect(s, t);
                    Connecting.Connect(t, new PNMLPlace(false, false, new System.Drawing.Point(x, 200), size, doc) { Name = "q" + x });
                }
                Menus.Open(panel, doc);
                panel.Apply("select all");
                // Selecting the specs leaves no transitions selected and three places: s, q100 and
                // q300.
                Menus.ChooseOn(editor, Menus.Node(editor, "s"), "interaction patterns", "select specs blocks and interface places");
                Assert.True(Menus.Selection(editor).Transitions.IsEmpty);
                Assert.Equal(3, Menus.Selection(editor).Places.Count);
                panel.Apply("select all");
                // Turning the specs into implementations leaves two pages and one port, and no
                // node named s.
                Menus.ChooseOn(editor, Menus.Node(editor, "s"), "interaction patterns", "specs -> implementations");
                var net = Menus.Net(editor).ContentAsSelection;
                Assert.Equal(2, net.Pages.Count);
                Assert.Equal(1, net.Ports.Count);
                Assert.Null(Menus.Node(editor, "s"));
            });
        }

        [Fact]
        public void SubnetsAndInterfacesAreMadeAndUndone()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                Menus.Open(panel, "p1>t t>p2");
                // "create subnet" on t replaces the transition with a page, so no transitions
                // remain.
                Menus.Choose(editor, Menus.Node(editor, "t"), "create subnet");
                var net = Menus.Net(editor);
                var page = net.ContentAsSelection.Pages.One;
                Assert.Equal(0, net.ContentAsSelection.Transitions.Count);
                // Converting the page back gives one transition, converting that gives a page
                // again, and flattening that page leaves no pages.
                Menus.Choose(editor, page, "subnets -> transitions");
                Assert.Equal(1, Menus.Net(editor).ContentAsSelection.Transitions.Count);
                Menus.Choose(editor, Menus.Net(editor).ContentAsSelection.Transitions.One, "transitions -> subnets");
                page = Menus.Net(editor).ContentAsSelection.Pages.One;
                Menus.Choose(editor, page, "flatten subnets");
                Assert.Equal(0, Menus.Net(editor).ContentAsSelection.Pages.Count);

                // places joined to the rest of the net stay outside the new subnet
                Menus.Open(panel, "t0>p1 p1>t t>p2 p2>t3");
                Menus.Choose(editor, Menus.Node(editor, "t"), "create subnet");
                // p1 and p2 are joined to t0 and t3 outside t, so both stay in the outer net: two
                // places.
                Assert.Equal(2, Menus.Net(editor).ContentAsSelection.Places.Count);
                // "create interface" on p1 adds one port, and "flatten interfaces" on that port
                // removes it again.
                Menus.Choose(editor, Menus.Node(editor, "p1"), "create interface");
                Assert.Equal(1, Menus.Net(editor).ContentAsSelection.Ports.Count);
                Menus.Choose(editor, Menus.Net(editor).ContentAsSelection.Ports.One, "flatten interfaces");
                Assert.Equal(0, Menus.Net(editor).ContentAsSelection.Ports.Count);
            });
        }

        [Fact]
        public void TransformSynthesizeAndReduceFromTheSubmenus()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                // The chain p0 -> t0 -> p1 -> t1 -> p2 is reduced by all Murata rules to p0 -> t0
                // -> p2.
                Menus.Open(panel, "p0>t0 t0>p1 p1>t1 t1>p2");
                panel.Apply("select all");
                Menus.ChooseOn(editor, Menus.Node(editor, "t0"), "reduce", "Murata", "all rules");
                Assert.Equal("p0>t0 t0>p2", Menus.Arcs(Menus.Net(editor)));

                // "add place loop" adds one place to p0 and p2, giving 3.
                Menus.Choose(editor, Menus.Node(editor, "t0"), "synthesize", "add place loop");
                Assert.Equal(3, Menus.Net(editor).ContentAsSelection.Places.Count);

                // ta and tb join p0 to p1 in the same way, so the identical-transitions rule keeps
                // one of them.
                Menus.Open(panel, "p0>ta ta>p1 p0>tb tb>p1");
                panel.Apply("select all");
                Menus.ChooseOn(editor, Menus.Node(editor, "ta"), "reduce", "Berthelot", "identical transitions");
                Assert.Equal(1, Menus.Net(editor).ContentAsSelection.Transitions.Count);

                // The remaining transition is made XOR first; unfolding it then yields one page.
                Menus.Choose(editor, Menus.Net(editor).ContentAsSelection.Transitions.One, "choice (XOR)");
                Menus.Choose(editor, Menus.Net(editor).ContentAsSelection.Transitions.One, "transform", "unfold XOR");
                Assert.Equal(1, Menus.Net(editor).ContentAsSelection.Pages.Count);

                var doc = new PNMLDocument();
                // Two pages, each holding a transition named a with its own two places, are
                // combined by the synchronous product into one page.
                Menus.Build(new PNMLPage(new System.Drawing.Point(60, 60), new System.Drawing.Size(20, 20), doc).net, "pa1>a a>pa2");
                Menus.Build(new PNMLPage(new System.Drawing.Point(160, 60), new System.Drawing.Size(20, 20), doc).net, "pb1>a a>pb2");
                Menus.Open(panel, doc);
                panel.Apply("select all");
                Menus.ChooseOn(editor, Menus.Net(editor).ContentAsSelection.Pages.One, "transform", "synchronous product");
                Assert.Equal(1, Menus.Net(editor).ContentAsSelection.Pages.Count);
            });
        }

        [Fact]
        public void FollowAReferenceGoUpAndPickASubnetInTheTree()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                Menus.Open(panel, "p1>t t>p2");
                panel.Apply("select all");
                Menus.ChooseOn(editor, Menus.Node(editor, "t"), "create subnet");
                var doc = Menus.Net(editor);
                var page = doc.ContentAsSelection.Pages.One;
                // "browse contents" shows the page's subnet, so the editor's net then has the
                // subnet's Id.
                Menus.Choose(editor, page, "browse contents");
                Assert.Equal(page.Subnet.Id, Menus.Net(editor).Id);
                new PNMLPlace(false, false, new System.Drawing.Point(300, 300), new System.Drawing.Size(20, 20), Menus.Net(editor)) { Name = "local" };
                // The new place "local" becomes a reference place whose "follow reference" item is
                // enabled and leads back to the outer net, the same object as doc.
                Menus.Choose(editor, Menus.Node(editor, "local"), "places -> pins");
                var pin = Menus.Node(editor, "local");
                Assert.IsType<PNMLReferencePlace>(pin);
                Assert.True(Menus.Pop(editor, pin, "follow reference").Enabled);
                Menus.Choose(editor, pin, "follow reference");
                Assert.Same(doc, Menus.Net(editor));

                Menus.Choose(editor, page, "browse contents");
                // Popped at (700, 700), an empty spot, the net menu offers "up to containing net",
                // which returns to doc.
                var up = Menus.Pop(editor, new System.Drawing.PointF(700, 700), "netMenu", "up to containing net");
                Assert.True(up.Visible && up.Enabled);
                up.PerformClick();
                Assert.Same(doc, Menus.Net(editor));

                // The tree view with one root and one child shows doc and its subnet; selecting
                // the child opens the subnet.
                var tree = Editor.All(main).OfType<System.Windows.Forms.TreeView>().First(v => v.Nodes.Count == 1 && v.Nodes[0].Nodes.Count == 1);
                tree.SelectedNode = tree.Nodes[0].Nodes[0];
                Assert.Equal(page.Subnet.Id, Menus.Net(editor).Id);
            });
        }
    }
}
