/*
 * Tests of the token game engine, each calling InitializeRun before playing. gameFor wraps a
 * document in a PNMLGame whose timed task processor works on the document's transition marking,
 * and click fires a transition in manual mode with any available actor. twoTokens builds p1 with
 * two tokens -> t -> p2, plus a transition u fed by an empty place p3. The tests cover manual
 * firing with and without processing time, transitions with roles waiting until a role with an
 * actor starts them, and an automatic simulation stopping at a limit on completed cases.
 */
using System.Drawing;
using System.Threading;
using PNML;
using PNMLTokenGame;
using PNMLUtilities;
using Xunit;

namespace TokenGame.Tests
{
    /// <summary>The manual token game as 029's DiagramManualPlayer drives it, and the automatic simulation as 030's DiagramAutoPlayer does.</summary>
    public class GameTests
    {
        static PNMLGame gameFor(PNMLDocument doc)
        {
            // The processor shares the game state's TransitionMarking, where tokens sit while a
            // timed transition is busy, so the tests can count them there.
            return new PNMLGame(doc, new PNMLTimedTaskProcessor(doc.GameState.TransitionMarking));
        }

        /// <summary>A click on a transition: as DiagramManualPlayer.elementSelectedAndGameMode.</summary>
        static bool click(PNMLGame game, PNMLTransition trans)
        {
            // The result is false when the transition cannot fire, as the disabled u and the
            // emptied p1 show below.
            return game.ActivateInManualGameMode(trans, game.AnyAvailableActorForTrans(trans));
        }

        /// <summary>p1 (2 tokens) -> t -> p2; u takes from the empty place p3.</summary>
        static PNMLDocument twoTokens(double time, out PNMLPlace p1, out PNMLTransition t, out PNMLPlace p2, out PNMLTransition u)
        {
            var doc = new PNMLDocument();
            p1 = Nets.Place(doc, "p1", false, 50);
            t = Nets.Trans(doc, "t", time, 100);
            p2 = Nets.Place(doc, "p2", false, 150);
            // p3 gets no token, so u is never enabled, though it shares the output place p2 with
            // t.
            var p3 = Nets.Place(doc, "p3", false, 50);
            u = Nets.Trans(doc, "u", 0, 100);
            Connecting.Connect(p1, t);
            Connecting.Connect(t, p2);
            Connecting.Connect(p3, u);
            Connecting.Connect(u, p2);
            p1.Marking.Add(new PNMLTokenContent());
            p1.Marking.Add(new PNMLTokenContent());
            return doc;
        }

        [Fact]
        public void FiringAnEnabledTransitionMovesTokensADisabledOneCannotFire()
        {
            PNMLPlace p1, p2; PNMLTransition t, u;
            var doc = twoTokens(0, out p1, out t, out p2, out u);
            var game = gameFor(doc);
            game.InitializeRun();

            // u's only input, p3, is empty, so u can neither consume nor fire, and p1 keeps both
            // tokens.
            Assert.False(game.CanConsume(u));
            Assert.False(click(game, u));
            Assert.Equal(2, p1.Marking.Count);

            Assert.True(game.CanConsume(t));
            Assert.True(click(game, t));
            Assert.Equal(1, p1.Marking.Count);
            Assert.Equal(1, p2.Marking.Count);
            Assert.True(click(game, t));
            Assert.Equal(0, p1.Marking.Count);
            Assert.Equal(2, p2.Marking.Count);
            // p1 is empty after two firings, so a third click fails.
            Assert.False(click(game, t));
        }

        [Fact]
        public void TimedTransitionsHoldTokensUntilNothingElseCanHappen()
        {
            PNMLPlace p1, p2; PNMLTransition t, u;
            // With processing time mean 1, firings of t pass through the transition marking
            // instead of landing in p2 at once.
            var doc = twoTokens(1, out p1, out t, out p2, out u);
            var game = gameFor(doc);
            double now = -1;
            // now records the last time TimeAdvanced reported, and -1 means no advance has
            // happened yet.
            game.TimeAdvanced += x => now = x;
            game.InitializeRun();

            // The first token stays in t while t can still consume: time does not move.
            Assert.True(click(game, t));
            Assert.Equal(1, p1.Marking.Count);
            Assert.Equal(0, p2.Marking.Count);
            Assert.Equal(1, doc.GameState.TransitionMarking.Count(t));
            Assert.Equal(-1, now);
            // With nothing left to start, time advances and both jobs finish.
            Assert.True(click(game, t));
            Assert.Equal(2, p2.Marking.Count);
            Assert.Equal(0, doc.GameState.TransitionMarking.Count(t));
            Assert.True(now > 0);
        }

        [Fact]
        public void RoledTransitionsWaitForARoleWithAFreeActor()
        {
            // a (no role) -> b (role clerk, time 1); an idle role can start nothing.
            var doc = new PNMLDocument();
            var p1 = Nets.Place(doc, "p1", false, 50);
            var a = Nets.Trans(doc, "a", 0, 100);
            var p2 = Nets.Place(doc, "p2", false, 150);
            var b = Nets.Trans(doc, "b", 1, 200);
            var p3 = Nets.Place(doc, "p3", false, 250);
            Connecting.Connect(p1, a); Connecting.Connect(a, p2);
            Connecting.Connect(p2, b); Connecting.Connect(b, p3);
            var clerk = new PNMLRole("clerk", doc, "r1");
            var nobody = new PNMLRole("nobody", doc, "r2");
            clerk.AddActor("ann");
            // b gets two roles: clerk, which has the actor ann, and nobody, which has no actor.
            b.AddRole(clerk);
            b.AddRole(nobody);
            p1.Marking.Add(new PNMLTokenContent());
            p1.Marking.Add(new PNMLTokenContent());
            var game = gameFor(doc);
            game.InitializeRun();

            // Roleless transitions play by themselves, roled ones wait.
            Assert.True(game.TryToAdvanceToNextRoledConsumption());
            Assert.Equal(0, p1.Marking.Count);
            Assert.Equal(2, p2.Marking.Count);
            // Consumptions lists what a role can start: clerk has one entry, for b, and nobody,
            // having no actor, has none.
            Assert.Equal(1, game.Consumptions(clerk).Count);
            Assert.Equal(0, game.Consumptions(nobody).Count);

            // nobody has no actor, so starting b through it fails and both tokens stay in p2.
            Assert.False(game.ActivateTaskFromRole(b, null, nobody));
            Assert.Equal(2, p2.Marking.Count);
            Assert.True(game.ActivateTaskFromRole(b, null, clerk));
            // Ann is busy with the first token: time has moved and she finished it.
            Assert.Equal(1, p2.Marking.Count);
            Assert.Equal(1, p3.Marking.Count);
        }

        [Fact]
        public void SimulationStopsAtTheLimitOnCompletedCases()
        {
            // The emitter e keeps creating cases, which t, with one actor and processing time 2,
            // has to work through.
            var doc = Nets.EmitterToCollector();
            var game = gameFor(doc);
            // Both reporters count cases from the game, and their Count values feed the stop
            // condition and the asserts below.
            var completed = new PNMLNrCompletedCasesReporter(game, null);
            var generated = new PNMLNrGeneratedCasesReporter(game, null);
            bool started = false;
            // The first callback sets started when the run begins, and the fourth is the stop
            // test, which ends the run once five cases are completed.
            var simulation = new PNMLSimulation(game, () => started = true, null, () => completed.Count >= 5, null);
            game.InitializeRun();
            Assert.True(simulation.CanStart);
            simulation.StartIfPossible();
            // The simulation runs on its own, so the test polls IsRunning every 50 ms for at most
            // 200 rounds, about 10 seconds.
            for (int i = 0; i < 200 && simulation.IsRunning; i++) Thread.Sleep(50);

            Assert.False(simulation.IsRunning);
            Assert.True(started);
            Assert.Equal(5, completed.Count);
            // Generation runs ahead of the single clerk, so more cases were generated than
            // completed.
            Assert.True(generated.Count > 5);
            Assert.False(simulation.CanStart);
        }
    }
}
