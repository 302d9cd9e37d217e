using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using PNML;
using Velvonix.UserControls;
using Xunit;

namespace Velvonix.Tests
{
    /// <summary>
    /// One running editor for all tests of the collection, as in one session: the program's exe
    /// runs on its own thread (in a fresh domain it is then the entry assembly, as when started),
    /// the startup dialogs (splash, tips, the warning about the test host's own arguments) are
    /// closed as they come, and each test runs on the editor's thread.
    /// </summary>
    public sealed class Editor : IDisposable
    {
        readonly Thread _ui;
        public MainForm Main { get; private set; }

        public Editor()
        {
            var ready = new ManualResetEvent(false);
            _ui = new Thread(() =>
            {
                var timer = new System.Windows.Forms.Timer { Interval = 200 };
                timer.Tick += (s, e) =>
                {
                    var forms = Application.OpenForms.Cast<Form>().ToList();
                    var others = forms.Where(f => !(f is MainForm)).ToList();
                    foreach (var f in others) f.Close();
                    var main = forms.OfType<MainForm>().FirstOrDefault();
                    if (main == null || others.Count > 0 || !main.Visible) return;
                    timer.Stop();
                    Main = main;
                    ready.Set();
                };
                timer.Start();
                AppDomain.CurrentDomain.ExecuteAssembly(typeof(MainForm).Assembly.Location);
            });
            _ui.SetApartmentState(ApartmentState.STA);
            _ui.Start();
            Assert.True(ready.WaitOne(60000), "the main window did not open");
        }

        /// <summary>Runs <paramref name="body"/> on the editor's thread.</summary>
        public void Run(Action<MainForm> body)
        {
            Exception error = null;
            Main.Invoke(new MethodInvoker(() => { try { body(Main); } catch (Exception x) { error = x; } }));
            if (error != null) throw new Exception("failed in the editor", error);
        }

        /// <summary>
        /// Discards unsaved changes, opens a fresh test net the way a file named on the command
        /// line is opened, and runs <paramref name="body"/> with the window, its diagram panel and
        /// the editor.
        /// </summary>
        public void WithNet(Action<MainForm, DiagramPanel, DiagramEditor> body)
        {
            var path = NetFile();
            Run(main =>
            {
                var panel = All(main).OfType<DiagramPanel>().Single();
                All(main).OfType<VelvonixSidePanel>().Single().Mode.SetValue(InterfaceMode.editing);
                Answering(() => { if (panel.Applies("save unsaved")) panel.Apply("save unsaved"); });
                panel.SetNextFileToOpen(path);
                panel.Apply("reopen");
                body(main, panel, All(panel).OfType<DiagramEditor>().Single());
            });
        }

        public void Dispose()
        {
            Main.BeginInvoke(new MethodInvoker(() => Answering(Main.Close)));
            _ui.Join(30000);
        }

        /// <summary>A net file p1 -> t -> p2 in a fresh temp folder.</summary>
        public static string NetFile()
        {
            var doc = new PNMLDocument();
            var p1 = new PNMLPlace(false, false, new Point(50, 50), new Size(20, 20), doc) { Name = "p1" };
            var t = new PNMLTransition(false, new Point(100, 50), new Size(20, 20), doc) { Name = "t" };
            var p2 = new PNMLPlace(false, false, new Point(150, 50), new Size(20, 20), doc) { Name = "p2" };
            Connecting.Connect(p1, t);
            Connecting.Connect(t, p2);
            var text = new System.Text.StringBuilder();
            PNMLIO.PNMLIO.Export(doc, PNMLIO.PNMLIO.XmlStringWriter(text));
            var path = Temp("net.pnml");
            File.WriteAllText(path, text.ToString());
            return path;
        }

        public static string Temp(string name)
        {
            var dir = Path.Combine(Path.GetTempPath(), "velvonix-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return Path.Combine(dir, name);
        }

        public static IEnumerable<Control> All(Control c)
        {
            foreach (Control child in c.Controls)
            {
                yield return child;
                foreach (var d in All(child)) yield return d;
            }
        }

        public static List<string> Places(DiagramEditor editor)
        {
            var names = new List<string>();
            foreach (PNMLPlace p in editor.SelectionCopy().Net.Document.AllPlaces()) names.Add(p.Name);
            names.Sort();
            return names;
        }

        /// <summary>
        /// Runs <paramref name="run"/>; each dialog it opens is answered: a file dialog with the
        /// next of <paramref name="paths"/>, any other with No, OK or Cancel.
        /// </summary>
        public static void Answering(Action run, params string[] paths)
        {
            var queue = new Queue<string>(paths);
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                foreach (var f in Application.OpenForms.Cast<Form>().Where(f => !(f is MainForm) && f.Visible).ToList())
                {
                    var all = All(f).ToList();
                    var name = all.OfType<ComboBox>().FirstOrDefault(c => c.DropDownStyle == ComboBoxStyle.DropDown);
                    var go = all.OfType<Button>().FirstOrDefault(b => b.Text == "Save" || b.Text == "Open");
                    var no = all.OfType<Button>().FirstOrDefault(b => b.Text == "No" || b.Text == "OK" || b.Text == "Cancel");
                    if (name != null && go != null && queue.Count > 0) { name.Text = queue.Dequeue(); go.PerformClick(); }
                    else if (no != null) no.PerformClick();
                    else f.Close();
                }
            };
            timer.Start();
            try { run(); } finally { timer.Stop(); timer.Dispose(); }
        }

        /// <summary>The button of a shown command bar for the command (null: the drop-down one).</summary>
        public static ToolBarButton Button(MainForm main, string command)
        {
            return All(main).OfType<VelvonixCommandBars>().Single().Controls.OfType<ToolBar>().Where(b => b.Visible)
                .SelectMany(b => b.Buttons.Cast<ToolBarButton>())
                .Single(b => command == null ? b.DropDownMenu != null : (string)b.Tag == command);
        }

        /// <summary>
        /// Clicks the button (on its arrow for the drop-down one) as a person does: it must be
        /// enabled, inside its bar, and not covered by another control of the bars.
        /// </summary>
        public static void Press(MainForm main, string command)
        {
            var button = Button(main, command);
            var bar = (ToolBar)button.Parent;
            var r = button.Rectangle;
            var at = new Point(command == null ? r.Right - 3 : r.X + r.Width / 2, r.Y + r.Height / 2);
            var onBars = at + (Size)bar.Location;
            Assert.True(button.Enabled && bar.ClientRectangle.Contains(at) && bar.Parent.ClientRectangle.Contains(onBars), command + " can't be clicked");
            Assert.Same(bar, bar.Parent.Controls.Cast<Control>().First(c => c.Visible && c.Bounds.Contains(onBars)));
            foreach (var handler in new[] { "OnMouseDown", "OnMouseUp" })
                typeof(Control).GetMethod(handler, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(bar, new object[] { new MouseEventArgs(MouseButtons.Left, 1, at.X, at.Y, 0) });
        }

        /// <summary>Runs <paramref name="run"/>, answering each dialog it opens with <paramref name="button"/>.</summary>
        public static void Clicking(Action run, string button)
        {
            Answering<Form>(run, f => All(f).OfType<Button>().First(b => b.Text == button).PerformClick());
        }

        /// <summary>
        /// Runs <paramref name="run"/>, which shows a modal dialog of type <typeparamref name="T"/>,
        /// and lets <paramref name="answer"/> fill it in and close it.
        /// </summary>
        public static void Answering<T>(Action run, Action<T> answer) where T : Form
        {
            Exception error = null;
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                var f = Application.OpenForms.OfType<T>().FirstOrDefault(x => !(x is MainForm) && x.Visible);
                if (f == null || !f.Visible) return;
                timer.Stop();
                try { answer(f); } catch (Exception x) { error = x; f.Close(); }
            };
            timer.Start();
            try { run(); } finally { timer.Stop(); timer.Dispose(); }
            if (error != null) throw new Exception("answer failed", error);
        }
    }

    [CollectionDefinition("editor")]
    public class EditorCollection : ICollectionFixture<Editor> { }
}
