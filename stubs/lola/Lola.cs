// Stand-in for LoLA, the outside Petri-net model checker that LoLACaller runs as
// "dll-bin/lola.exe -P" (for 020's DeadlockGenerator). Only the dead-state search is offered.
//
// Reads a place/transition net in LoLA text from standard input:
//   PLACE p1, p2;  MARKING p1: 2;  TRANSITION t  CONSUME p1: 1;  PRODUCE p2: 1;  ...
// explores the reachable markings breadth first and, when it meets a marking in which no
// transition is enabled, prints "dead state found!" and, with -P, the path to it:
//   PATH, then one transition id per line, then an empty line, then the dead STATE.
// A net without a reachable dead marking gives a line without that phrase.

using System;
using System.Collections.Generic;
using System.Text;

namespace LolaStandIn
{
    static class Program
    {
        class Transition
        {
            public string Id;
            public readonly Dictionary<int, int> Consume = new Dictionary<int, int>();
            public readonly Dictionary<int, int> Produce = new Dictionary<int, int>();
        }

        static readonly List<string> places = new List<string>();
        static readonly Dictionary<string, int> placeIndex = new Dictionary<string, int>();
        static readonly List<Transition> transitions = new List<Transition>();

        static int Main(string[] args)
        {
            bool printPath = Array.IndexOf(args, "-P") >= 0;
            int[] initial;
            try
            {
                initial = Parse(Tokens(Console.In.ReadToEnd()));
            }
            catch (FormatException e)
            {
                Console.Error.WriteLine("lola: syntax error: " + e.Message);
                return 4;
            }

            // Breadth first, so the path found is a shortest one; each marking keeps the
            // marking and transition it was first reached by.
            var seen = new Dictionary<string, KeyValuePair<int[], Transition>>();
            var queue = new Queue<int[]>();
            seen.Add(Key(initial), new KeyValuePair<int[], Transition>(null, null));
            queue.Enqueue(initial);
            while (queue.Count > 0)
            {
                int[] m = queue.Dequeue();
                bool dead = true;
                foreach (Transition t in transitions)
                {
                    if (!Enabled(t, m)) continue;
                    dead = false;
                    int[] next = Fire(t, m);
                    string key = Key(next);
                    if (seen.ContainsKey(key)) continue;
                    seen.Add(key, new KeyValuePair<int[], Transition>(m, t));
                    queue.Enqueue(next);
                }
                if (dead)
                {
                    Console.WriteLine("lola: " + seen.Count + " states");
                    Console.WriteLine("dead state found!");
                    if (printPath) WritePath(m, seen);
                    return 0;
                }
            }
            Console.WriteLine("lola: " + seen.Count + " states, none of them dead");
            return 1;
        }

        static void WritePath(int[] dead, Dictionary<string, KeyValuePair<int[], Transition>> seen)
        {
            var path = new List<string>();
            for (var step = seen[Key(dead)]; step.Value != null; step = seen[Key(step.Key)])
                path.Insert(0, step.Value.Id);
            var output = new StringBuilder("PATH\n");
            foreach (string id in path) output.Append(id).Append('\n');
            output.Append("\nSTATE\n");
            for (int i = 0; i < places.Count; i++)
                if (dead[i] > 0) output.Append(places[i]).Append(" : ").Append(dead[i]).Append('\n');
            Console.Out.Write(output.ToString());
        }

        static bool Enabled(Transition t, int[] m)
        {
            foreach (var c in t.Consume)
                if (m[c.Key] < c.Value) return false;
            return true;
        }

        static int[] Fire(Transition t, int[] m)
        {
            var next = (int[])m.Clone();
            foreach (var c in t.Consume) next[c.Key] -= c.Value;
            foreach (var p in t.Produce) next[p.Key] += p.Value;
            return next;
        }

        static string Key(int[] m)
        {
            return string.Join(",", m);
        }

        // Words, numbers and the marks , ; : as separate tokens; { comments } are skipped.
        static List<string> Tokens(string text)
        {
            var tokens = new List<string>();
            var word = new StringBuilder();
            bool inComment = false;
            foreach (char c in text)
            {
                if (inComment) { inComment = c != '}'; continue; }
                if (char.IsWhiteSpace(c) || c == ',' || c == ';' || c == ':' || c == '{')
                {
                    if (word.Length > 0) { tokens.Add(word.ToString()); word.Length = 0; }
                    if (c == '{') inComment = true;
                    else if (!char.IsWhiteSpace(c)) tokens.Add(c.ToString());
                    continue;
                }
                word.Append(c);
            }
            if (word.Length > 0) tokens.Add(word.ToString());
            return tokens;
        }

        // PLACE list; [MARKING list;] then TRANSITION id [CONSUME list;] [PRODUCE list;] ...
        static int[] Parse(List<string> tok)
        {
            int i = 0;
            Expect(tok, ref i, "PLACE");
            while (tok[i] != ";")
            {
                if (tok[i] == ",") { i++; continue; }
                placeIndex.Add(tok[i], places.Count);
                places.Add(tok[i++]);
            }
            i++;
            var marking = new int[places.Count];
            if (i < tok.Count && tok[i].ToUpperInvariant() == "MARKING")
            {
                i++;
                foreach (var entry in List(tok, ref i)) marking[entry.Key] += entry.Value;
            }
            while (i < tok.Count)
            {
                Expect(tok, ref i, "TRANSITION");
                var t = new Transition { Id = tok[i++] };
                if (i < tok.Count && tok[i].ToUpperInvariant() == "CONSUME")
                {
                    i++;
                    foreach (var entry in List(tok, ref i)) Add(t.Consume, entry);
                }
                if (i < tok.Count && tok[i].ToUpperInvariant() == "PRODUCE")
                {
                    i++;
                    foreach (var entry in List(tok, ref i)) Add(t.Produce, entry);
                }
                transitions.Add(t);
            }
            return marking;
        }

        static void Add(Dictionary<int, int> arcs, KeyValuePair<int, int> entry)
        {
            int w;
            arcs.TryGetValue(entry.Key, out w);
            arcs[entry.Key] = w + entry.Value;
        }

        // "id: n, id: n, ... ;" (an empty list is just ";")
        static List<KeyValuePair<int, int>> List(List<string> tok, ref int i)
        {
            var list = new List<KeyValuePair<int, int>>();
            while (tok[i] != ";")
            {
                if (tok[i] == ",") { i++; continue; }
                int place;
                if (!placeIndex.TryGetValue(tok[i], out place))
                    throw new FormatException("undeclared place " + tok[i]);
                int n;
                if (tok[i + 1] != ":" || !int.TryParse(tok[i + 2], out n))
                    throw new FormatException("expected " + tok[i] + ": <number>");
                list.Add(new KeyValuePair<int, int>(place, n));
                i += 3;
            }
            i++;
            return list;
        }

        static void Expect(List<string> tok, ref int i, string keyword)
        {
            if (i >= tok.Count || tok[i].ToUpperInvariant() != keyword)
                throw new FormatException("expected " + keyword);
            i++;
        }
    }
}
