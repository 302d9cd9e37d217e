/*
 * Builders for the nets the game and YasSim tests play on. Place and Trans create 20x20 nodes on
 * the row y = 50 at a given x, and Trans also sets the mean processing time. The two net builders
 * wire these nodes with Connecting.Connect, and Write exports a net to PNML text, which
 * YasSimTests saves for the tool to read.
 */
using System.Drawing;
using System.Text;
using PNML;

namespace TokenGame.Tests
{
    /// <summary>The nets the tests play on.</summary>
    static class Nets
    {
        internal static PNMLPlace Place(PNMLDocument doc, string name, bool cased, int x)
        {
            // The first flag is always false here, and cased sets the second flag, which makes the
            // place case sensitive.
            return new PNMLPlace(false, cased, new Point(x, 50), new Size(20, 20), doc) { Name = name };
        }

        internal static PNMLTransition Trans(PNMLDocument doc, string name, double time, int x)
        {
            return new PNMLTransition(false, new Point(x, 50), new Size(20, 20), doc) { Name = name, ProcessingTimeMean = time };
        }

        /// <summary>emitter e (time 1) -> p -> t (time 2, role "clerk" with one actor) -> q -> collector c: a queue builds up in p</summary>
        internal static PNMLDocument EmitterToCollector()
        {
            var doc = new PNMLDocument();
            var e = Trans(doc, "e", 1, 50);
            // p and q are made case sensitive, so their tokens are told apart by case.
            var p = Place(doc, "p", true, 100);
            var t = Trans(doc, "t", 2, 150);
            var q = Place(doc, "q", true, 200);
            // c has no output place, so each token it takes leaves the net.
            var c = Trans(doc, "c", 0, 250);
            Connecting.Connect(e, p);
            Connecting.Connect(p, t);
            Connecting.Connect(t, q);
            Connecting.Connect(q, c);
            var clerk = new PNMLRole("clerk", doc, "r1");
            clerk.AddActor("ann");
            t.AddRole(clerk);
            return doc;
        }

        /// <summary>emitter order -> ready -> pick -> picked -> collector pack -> shipped (uncased): one case walks through</summary>
        internal static PNMLDocument StateMachine()
        {
            var doc = new PNMLDocument();
            var ready = Place(doc, "ready", true, 100);
            var picked = Place(doc, "picked", true, 200);
            // The emitter order is created inline and is reached only through its arc to ready.
            Connecting.Connect(Trans(doc, "order", 1, 50), ready);
            var pick = Trans(doc, "pick", 0, 150);
            Connecting.Connect(ready, pick);
            Connecting.Connect(pick, picked);
            var pack = Trans(doc, "pack", 0, 250);
            Connecting.Connect(picked, pack);
            // shipped is not case sensitive, unlike ready and picked.
            Connecting.Connect(pack, Place(doc, "shipped", false, 300));
            return doc;
        }

        internal static string Write(PNMLDocument doc)
        {
            var text = new StringBuilder();
            PNMLIO.PNMLIO.Export(doc, PNMLIO.PNMLIO.XmlStringWriter(text));
            return text.ToString();
        }
    }
}
