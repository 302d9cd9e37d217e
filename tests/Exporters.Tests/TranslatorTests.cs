/*
 * Tests the BPMN to PNML translation. An XML reader feeds BPMN2PNML.Translator, and PNMLIO.Import
 * turns the translator's output into a PNMLDocument. One test loads order.bpmn and checks which
 * elements become places, which become transitions, and the arcs between them. The other
 * translates an inline process that has a two-way sequence flow.
 */
using System.IO;
using System.Linq;
using PNML;
using PNML.Tests;
using Xunit;

namespace Exporters.Tests
{
    public class TranslatorTests
    {
        /// <summary>Reads a .bpmn file the way the editor's importer does.</summary>
        static PNMLDocument ImportBpmn(string path)
        {
            var xmlImporter = PNMLIO.PNMLIO.XmlFileReader(path, true);
            return PNMLIO.PNMLIO.Import(new BPMN2PNML.Translator().Translate(xmlImporter), null);
        }

        [Fact]
        public void TranslatesABpmnProcessIntoANet()
        {
            // order.bpmn is looked up in the test assembly's own directory, so the file must be
            // copied to the build output.
            var doc = ImportBpmn(Path.Combine(Path.GetDirectoryName(typeof(TranslatorTests).Assembly.Location), "order.bpmn"));
            var sel = doc.ContentAsSelection;
            Assert.Equal("Order", doc.Name);
            // events and the exclusive gateway are places, and a place stands on each flow
            // between two transitions
            Assert.Equal(new[] { "end", "f2", "f3", "f4", "f5", "f6", "ok", "start" },
                doc.place.L().Select(p => p.Id).OrderBy(i => i));
            // The start event's place holds one initial token and takes the event's name, not its
            // id.
            Assert.Equal(1, doc.place.L().Single(p => p.Id == "start").Marking.Count);
            Assert.Equal("Order in", doc.place.L().Single(p => p.Id == "start").Name);
            // tasks, parallel gateways and the collapsed subprocess are transitions, and a
            // transition stands on the flow between two places
            Assert.Equal(new[] { "bill", "check", "f8", "fork", "pack", "sync" },
                sel.Transitions.L().Select(t => t.Id).OrderBy(i => i));
            Assert.Equal(14, sel.Arcs.Count);
            // f8 takes its id from a flow, yet its name is done, and it joins place ok to place
            // end.
            var done = sel.Transitions.L().Single(t => t.Id == "f8");
            Assert.Equal("done", done.Name);
            Assert.Equal(new[] { "ok" }, done.PreDerefBag.L().Select(p => p.Id));
            Assert.Equal(new[] { "end" }, done.PostDerefBag.L().Select(p => p.Id));
            var bill = sel.Transitions.L().Single(t => t.Id == "bill");
            Assert.Equal(new[] { "f4" }, bill.PreDerefBag.L().Select(p => p.Id));
            Assert.Equal(new[] { "f6" }, bill.PostDerefBag.L().Select(p => p.Id));
        }

        [Fact]
        public void ATwoWayFlowBecomesAFlowEachWay()
        {
            // associationDirection Both on a flow between two tasks yields a place f for the
            // forward direction and a place f-back for the return. So b consumes from f and
            // produces into f-back.
            var bpmn = "<definitions><process id='p'><task id='a'/><task id='b'/>"
                + "<sequenceFlow id='f' sourceRef='a' targetRef='b' associationDirection='Both'/></process></definitions>";
            var doc = PNMLIO.PNMLIO.Import(new BPMN2PNML.Translator().Translate(PNMLIO.PNMLIO.XmlStringReader(bpmn, true)), null);
            var b = doc.ContentAsSelection.Transitions.L().Single(t => t.Id == "b");
            Assert.Equal(new[] { "f" }, b.PreDerefBag.L().Select(p => p.Id));
            Assert.Equal(new[] { "f-back" }, b.PostDerefBag.L().Select(p => p.Id));
        }
    }
}
