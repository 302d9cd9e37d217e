using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using PNML;
using PNML.Collections;

namespace Controls.Tests
{
    static class Ui
    {
        /// <summary>p1 (2 tokens) -> t -> p2, and p3 on its own; p1 at (50,50), t at (100,50).</summary>
        public static PNMLDocument Net()
        {
            var doc = new PNMLDocument();
            var p1 = new PNMLPlace(false, false, new Point(50, 50), new Size(20, 20), doc) { Name = "p1" };
            var t = new PNMLTransition(false, new Point(100, 50), new Size(20, 20), doc) { Name = "t" };
            var p2 = new PNMLPlace(false, false, new Point(150, 50), new Size(20, 20), doc) { Name = "p2" };
            new PNMLPlace(false, false, new Point(100, 120), new Size(20, 20), doc) { Name = "p3" };
            Connecting.Connect(p1, t);
            Connecting.Connect(t, p2);
            p1.Marking.Add(new PNMLTokenContent());
            p1.Marking.Add(new PNMLTokenContent());
            return doc;
        }

        public static string NetFile(string name)
        {
            var path = Path.Combine(Path.GetTempPath(), name);
            var text = new System.Text.StringBuilder();
            PNMLIO.PNMLIO.Export(Net(), PNMLIO.PNMLIO.XmlStringWriter(text));
            File.WriteAllText(path, text.ToString());
            return path;
        }

        public static List<string> Names<T>(IPNMLEnumerable<T> items) where T : PNMLNode
        {
            var names = new List<string>();
            foreach (var item in items)
                names.Add(item.Name);
            names.Sort();
            return names;
        }

        public static List<T> L<T>(IPNMLEnumerable<T> items) where T : class
        {
            var list = new List<T>();
            foreach (var item in items)
                list.Add(item);
            return list;
        }

        public static PNMLPlace Place(IPNMLNet net, string name)
        {
            return L(net.Document.AllPlaces()).Single(p => p.Name == name);
        }

        public static int Tokens(IPNMLSelectionRO sel, string place)
        {
            return Place(sel.Net, place).Marking.Count;
        }

        /// <summary>
        /// Runs <paramref name="run"/> (which enters a message loop, e.g. a modal dialog) while
        /// <paramref name="step"/> is called on a timer until it returns true. A failing step
        /// closes every open form so the loop ends, and is rethrown here.
        /// </summary>
        public static void During(Action run, Func<bool> step)
        {
            Exception error = null;
            before = Application.OpenForms.Cast<Form>().ToList();
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                timer.Stop();   // a step may run a modal loop of its own
                try { if (!step()) timer.Start(); }
                catch (Exception x)
                {
                    error = x;
                    foreach (var f in Application.OpenForms.Cast<Form>().ToList()) f.Close();
                }
            };
            timer.Start();
            try { run(); } finally { timer.Stop(); timer.Dispose(); }
            if (error != null) throw new Exception("step failed", error);
        }

        static List<Form> before = new List<Form>();

        /// <summary>A form opened since During started.</summary>
        public static Form OpenForm(Func<Form, bool> which)
        {
            return Application.OpenForms.Cast<Form>().Where(f => !before.Contains(f)).FirstOrDefault(which);
        }

        public static IEnumerable<Control> All(Control c)
        {
            foreach (Control child in c.Controls)
            {
                yield return child;
                foreach (var d in All(child)) yield return d;
            }
        }

        /// <summary>Answers Mono's file dialog: types <paramref name="path"/> and presses the button.</summary>
        public static bool Answer(Form dialog, string path, string button)
        {
            var all = All(dialog).ToList();
            if (path != null)
                all.OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = path;
            all.OfType<Button>().First(b => b.Text == button).PerformClick();
            return true;
        }

        /// <summary>Raises a protected mouse handler (OnMouseDown, OnMouseMove, OnMouseUp) as a mouse would.</summary>
        public static void Mouse(Control c, string handler, int x, int y, MouseButtons buttons = MouseButtons.Left)
        {
            typeof(Control).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(c, new object[] { new MouseEventArgs(buttons, 1, x, y, 0) });
        }

        /// <summary>Number of pixels that differ from the control's background.</summary>
        public static int Drawn(Control c)
        {
            using (var bm = new Bitmap(c.Width, c.Height))
            {
                c.DrawToBitmap(bm, new Rectangle(0, 0, c.Width, c.Height));
                int n = 0;
                var back = c.BackColor.ToArgb();
                for (int x = 0; x < bm.Width; x++)
                    for (int y = 0; y < bm.Height; y++)
                        if (bm.GetPixel(x, y).ToArgb() != back) n++;
                return n;
            }
        }

        /// <summary>Shows <paramref name="c"/> docked in a form, runs <paramref name="body"/>, then closes the form.</summary>
        public static void Shown(Control c, Action body)
        {
            using (var f = new Form { ClientSize = new Size(400, 300) })
            {
                c.Dock = DockStyle.Fill;
                f.Controls.Add(c);
                f.Show();
                Application.DoEvents();
                try { body(); } finally { f.Close(); }
            }
        }
    }
}
