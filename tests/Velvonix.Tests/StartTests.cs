/*
 * Checks the editor at start-up in two ways. The first test looks at the main window's menus,
 * panels and title while the shared editor has the test net open. The second starts the program in
 * its own mono process and polls Mono's file-based registry to see the net recorded as a recent
 * document.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Velvonix.UserControls;
using Xunit;

namespace Velvonix.Tests
{
    [Collection("editor")]
    public class StartTests
    {
        readonly Editor _editor;
        public StartTests(Editor editor) { _editor = editor; }

        [Fact]
        public void MainFormOpensWithMenusSidePanelAndDiagramPanel()
        {
            _editor.WithNet((main, panel, editor) =>
            {
                Assert.Equal(new[] { "File", "Edit", "View", "Roles", "Options", "Help" },
                    main.Menu.MenuItems.Cast<MenuItem>().Select(mi => mi.Text));
                // Exactly one side panel must exist; it is in editing mode and shows its building
                // blocks.
                var side = Editor.All(main).OfType<VelvonixSidePanel>().Single();
                Assert.True(side.Visible);
                Assert.Equal(InterfaceMode.editing, side.Mode.Value);
                Assert.True(Editor.All(side).OfType<BuildingBlocks>().Single().Visible);
                Assert.True(editor.Visible);
                Assert.True(Editor.All(panel).OfType<FileCommandBar>().Single().Visible);
                Assert.True(Editor.All(panel).OfType<EditCommandBar>().Single().Visible);
                // The manual game bar is hidden while editing.
                Assert.False(Editor.All(panel).OfType<ManualGameCommandBar>().Single().Visible);
                Assert.Equal(new[] { "p1", "p2" }, Editor.Places(editor));
                // The title ends with " - " and the path of the open net.
                Assert.EndsWith(" - " + editor.SelectionCopy().Net.Document.FilePath, main.Text);
            });
        }

        /// <summary>
        /// Starts Velvonix.exe as the README does, with a net on its command line and a fresh
        /// registry (HOME), and waits until the net is open: the editor then lists it as the most
        /// recent document in the registry.
        /// </summary>
        [Fact]
        public void TheExeOpensTheNetGivenOnItsCommandLine()
        {
            var path = Editor.NetFile();
            var home = Path.GetDirectoryName(path);
            var psi = new ProcessStartInfo("mono", "\"" + typeof(MainForm).Assembly.Location + "\" \"" + path + "\"")
            { UseShellExecute = false, WorkingDirectory = home, RedirectStandardError = true };
            // HOME is set to the net's folder, so the child's registry under HOME/.mono starts
            // empty and holds only what this run writes.
            psi.EnvironmentVariables["HOME"] = home;
            // MONO_IOMAP=all makes Mono look up file paths case-insensitively.
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var p = Process.Start(psi))
            {
                try
                {
                    string listed = null;
                    // Polls every 500 ms for up to 120 rounds (60 s), stopping early once the
                    // entry is found or the process has exited.
                    for (int i = 0; i < 120 && listed == null && !p.HasExited; i++)
                    {
                        Thread.Sleep(500);
                        var registry = Path.Combine(home, ".mono");
                        if (!Directory.Exists(registry)) continue;
                        // Mono keeps each registry key as a values.xml file. The net counts as
                        // open once one of these files holds both MRUInputDocument and its path.
                        listed = Directory.GetFiles(registry, "values.xml", SearchOption.AllDirectories)
                            .Select(File.ReadAllText).FirstOrDefault(t => t.Contains("MRUInputDocument") && t.Contains(path));
                    }
                    // If the program exited early, its standard error becomes the failure message.
                    Assert.False(p.HasExited, p.HasExited ? p.StandardError.ReadToEnd() : "");
                    Assert.NotNull(listed);
                }
                finally
                {
                    // The editor does not stop by itself, so it is killed after the checks,
                    // whether they passed or failed.
                    if (!p.HasExited) p.Kill();
                }
            }
        }
    }
}
