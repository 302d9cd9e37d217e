using System;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using PNML;
using BririBex.UserControls;

namespace Velvonix.Tests
{
    /// <summary>
    /// Each edit records an undo step that keeps the edited objects and goes on with copies, so
    /// tests look elements up again after each edit.
    /// A person's hand on a diagram: mouse presses, moves and releases at net coordinates, with
    /// the modifier keys held as the X keyboard state that Control.ModifierKeys reads.
    /// </summary>
    public static class Canvas
    {
        const BindingFlags Hidden = BindingFlags.NonPublic | BindingFlags.Instance;

        public static Point Screen(DiagramViewer viewer, float x, float y)
        {
            var toScreen = typeof(DiagramViewer).GetMethod("pnmlToMe", Hidden, null, new[] { typeof(PointF) }, null);
            return Point.Round((PointF)toScreen.Invoke(viewer, new object[] { new PointF(x, y) }));
        }

        static void Send(Control c, string handler, MouseButtons button, int clicks, Point at)
        {
            typeof(Control).GetMethod(handler, Hidden).Invoke(c, new object[] { new MouseEventArgs(button, clicks, at.X, at.Y, 0) });
        }

        /// <summary>Holds <paramref name="keys"/> (Shift, Control, Alt or none) down.</summary>
        public static void Hold(Keys keys)
        {
            var keyboard = typeof(Control).Assembly.GetType("System.Windows.Forms.XplatUIX11")
                .GetField("Keyboard", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            var state = (byte[])keyboard.GetType().GetField("key_state_table", Hidden).GetValue(keyboard);
            state[0x10] = (byte)((keys & Keys.Shift) != 0 ? 0x80 : 0);
            state[0x11] = (byte)((keys & Keys.Control) != 0 ? 0x80 : 0);
            state[0x12] = (byte)((keys & Keys.Alt) != 0 ? 0x80 : 0);
        }

        public static void Click(DiagramViewer viewer, float x, float y, Keys keys = Keys.None, MouseButtons button = MouseButtons.Left)
        {
            var at = Screen(viewer, x, y);
            Hold(keys);
            try
            {
                Send(viewer, "OnMouseDown", button, 1, at);
                Send(viewer, "OnMouseUp", button, 1, at);
            }
            finally { Hold(Keys.None); }
        }

        /// <summary>Presses at (x1, y1), moves in steps to (x2, y2) and releases there.</summary>
        public static void Drag(DiagramViewer viewer, float x1, float y1, float x2, float y2, Keys keys = Keys.None)
        {
            Hold(keys);
            try
            {
                Send(viewer, "OnMouseDown", MouseButtons.Left, 1, Screen(viewer, x1, y1));
                for (int i = 1; i <= 4; i++)
                    Send(viewer, "OnMouseMove", MouseButtons.Left, 0, Screen(viewer, x1 + (x2 - x1) * i / 4, y1 + (y2 - y1) * i / 4));
                Send(viewer, "OnMouseUp", MouseButtons.Left, 1, Screen(viewer, x2, y2));
            }
            finally { Hold(Keys.None); }
        }

        /// <summary>The members of a net collection, as a list.</summary>
        public static System.Collections.Generic.List<T> List<T>(PNML.Collections.IPNMLEnumerable<T> items) where T : class
        {
            var list = new System.Collections.Generic.List<T>();
            foreach (T item in items) list.Add(item);
            return list;
        }

        public static T Node<T>(DiagramViewer viewer, string name) where T : PNMLNode
        {
            return List(viewer.SelectionCopy().Net.ContentAsSelection).OfType<T>().FirstOrDefault(e => e.Name == name);
        }

        public static int Count<T>(DiagramViewer viewer) where T : PNMLElement
        {
            return List(viewer.SelectionCopy().Net.ContentAsSelection).OfType<T>().Count();
        }

        public static string[] Selected(DiagramViewer viewer)
        {
            return List(viewer.SelectionCopy()).Where(e => e is PNMLNode).Select(e => e.Name).OrderBy(n => n).ToArray();
        }

        /// <summary>Opens the viewer's context menu <paramref name="menu"/> as its Popup does and clicks its item <paramref name="item"/>.</summary>
        public static void MenuItem(DiagramViewer viewer, string menu, string item)
        {
            var t = viewer.GetType();
            var context = (ContextMenu)t.GetField(menu, Hidden).GetValue(viewer);
            t.GetMethod(menu + "_Popup", Hidden).Invoke(viewer, new object[] { context, EventArgs.Empty });
            var mi = (System.Windows.Forms.MenuItem)t.GetField(item, Hidden).GetValue(viewer);
            if (!mi.Visible || !mi.Enabled) throw new InvalidOperationException(item + " is not offered");
            mi.PerformClick();
        }

        /// <summary>
        /// A net file of the given places ("p") and transitions ("t") at the given centres, each
        /// connected to the one before; a capital "P" or "T" starts a new chain.
        /// </summary>
        public static string NetFile(params object[] kindNameXY)
        {
            var doc = new PNMLDocument();
            PNMLNode last = null;
            for (int i = 0; i < kindNameXY.Length; i += 4)
            {
                var at = new Point((int)kindNameXY[i + 2], (int)kindNameXY[i + 3]);
                var kind = (string)kindNameXY[i];
                if (kind != kind.ToLower()) last = null;
                PNMLNode node = kind.ToLower() == "p"
                    ? (PNMLNode)new PNMLPlace(false, false, at, new Size(20, 20), doc) { Name = (string)kindNameXY[i + 1] }
                    : new PNMLTransition(false, at, new Size(20, 20), doc) { Name = (string)kindNameXY[i + 1] };
                if (last != null) Connecting.Connect(last, node);
                last = node;
            }
            var text = new System.Text.StringBuilder();
            PNMLIO.PNMLIO.Export(doc, PNMLIO.PNMLIO.XmlStringWriter(text));
            var path = Editor.Temp("net.pnml");
            System.IO.File.WriteAllText(path, text.ToString());
            return path;
        }

        /// <summary>Clicks the Options menu item <paramref name="text"/> so that it ends checked or not.</summary>
        public static void Option(MainForm main, string text, bool on)
        {
            var options = main.Menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "Options");
            var item = options.MenuItems.Cast<MenuItem>().Single(m => m.Text == text);
            if (item.Checked != on) item.PerformClick();
        }
    }
}
