/*
 * Decides whether a selection reduces to a state machine or an acyclic marked graph by repeatedly
 * collapsing sub-nets into single nodes. The one-argument Applies returns false unless
 * ArcsWithMultiplicity applies, requires exactly one start node and one end node, and copies the
 * net into a fresh PNMLDocument because Quotient deletes nodes. CheckST then computes forward
 * distances from the start and backward distances to the end, grows a candidate factor around each
 * node with findFactor, and if a proper multi-node factor passes CheckSMMG, replaces it with one
 * node and recurses. When no factor qualifies, the remaining net itself must pass CheckSMMG.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

using PNML;
using PNML.Collections;

using PNMLClassChecks;

using PNMLModifiers;

using PNMLProperties;

namespace PNMLWorkflow
{
  /// <summary>
  /// Given a selection N checks if N
  /// (a -)-terminal net where - denotes a acyclic marked graph,
  /// a S-net, or the selection is only arcs and transitions
  /// </summary>
  public class STNetCheck : IPNMLProperty
  {
    public bool Applies(IPNMLSelectionRO sel)
    {
      IPNMLSelection N = sel.Clone();

      IPNMLModifier aware = new ArcsWithMultiplicity();
      if (!aware.Applies(sel)) return false;

      aware = new UniqueEnding();
      IPNMLSelection fin = aware.Execute(N);

      aware = new UniqueStarting();
      IPNMLSelection init = aware.Execute(N);
      // Both the start set and the end set must hold a single node; several sources or sinks
      // reject the net at once.
      if (!fin.IsSingleton || !init.IsSingleton) return false;
      PNMLNode i = init.Nodes.One;
      PNMLNode f = fin.Nodes.One;
      return Applies(N, i, f);
    }
    
    public bool Applies(IPNMLSelection N, PNMLNode i, PNMLNode f)
    {
      PNMLDocument doc = new PNMLDocument();
      // iso maps each original element to its copy, so i and f are translated into the copied
      // document before checking.
      var iso = doc.CopyFrom(N);
      var fin = (PNMLNode) iso.Of(f);
      var init = (PNMLNode) iso.Of(i);
      IPNMLSelection sel = doc.ContentAsSelection;
      return CheckST(sel, init,fin);
    }


    public bool CheckST(IPNMLSelection N, PNMLNode i, PNMLNode f)
    {
      // Nodes that cannot reach f, or cannot be reached from i, keep the distance -1 in these
      // maps.
      StringToIntMapping D_f = CompDistEnd(N, f);
      StringToIntMapping D_i = compDistInit(N, i);

      Queue Q = new Queue();
      // Every node except the end node is tried as the seed of a factor, in selection order.
      foreach(PNMLNode n in N.Nodes)
      {
        if (n.Id != f.Id)
          Q.Enqueue(n);
      }
      while (Q.Count > 0)
      {
        PNMLNode x = (PNMLNode)Q.Dequeue();
        IPNMLSelection M = findFactor(N, x, D_i, D_f);
        // more than one node and not everything
        if (M.Nodes.Count > 1 && M.Nodes.Count != N.Nodes.Count
          && CheckSMMG(M))
        {
          // The first qualifying factor is collapsed and the whole check restarts on the quotient
          // with fresh distance maps.
          return CheckST(Quotient(N,M), i, f);
        }
      }

      // No proper factor passed, so the net as a whole must be a state machine or acyclic marked
      // graph.
      return CheckSMMG(N);
    }



    /// <summary>
    /// Grows M from x and its neighbours until the frontier toward the start (M_0) and toward the
    /// end (M_f) each shrink to one node that alone holds the minimal distance. Example: preset
    /// {a}, postset {b} with D_i a=1, x=2, b=3 gives d0=1 and nodes1={a}; M_0={x,a,b} differs from
    /// {a}, so x or b is removed and its unseen presets are added, until M_0 equals {a}.
    /// </summary>
    private IPNMLSelection findFactor(
      IPNMLSelection N, PNMLNode x, StringToIntMapping D_i, StringToIntMapping D_f)
    {
      PNMLSelection M = new PNMLSelection(N.Net);
      PNMLSelection M_0 = new PNMLSelection(N.Net);
      PNMLSelection M_f = new PNMLSelection(N.Net);
      PNMLSelection tmp = new PNMLSelection(N.Net);
      ConcatSel(tmp, x.PresetNodes);
      ConcatSel(tmp, x.PostsetNodes);
      M.Add(x);
      M.AddRange(tmp);
      M_0.Add(x);
      M_0.AddRange(tmp);
      M_f.Add(x);
      M_f.AddRange(tmp);
      int d0 = minimum(M_0, D_i);
      int df = minimum(M_f, D_f);
      PNMLSelection nodes1 = new PNMLSelection(N.Net);
      nodes1.AddRange(getSetWithVal(M_0, d0, D_i));
      PNMLSelection nodes2 = new PNMLSelection(N.Net);
      nodes2.AddRange(getSetWithVal(M_f, df, D_f));

      while (
        nodes1.Nodes.Count != 1 ||
        nodes2.Nodes.Count != 1 ||
        !setEqual(M_0, nodes1) ||
        !setEqual(M_f, nodes2))
      {
        PNMLNode n;
        if (
          nodes1.Nodes.Count != 1 ||
          !setEqual(M_0, nodes1))
        {
          if (nodes1.Nodes.Count == 1)
          {
            n = pick(M_0, nodes1);
          }
          else
          {
            if (nodes1.Count > 0) n = pick(nodes1);
            else n = pick(M_0);
          }
          tmp.Clear();
          // With both start-side sets empty the whole net is returned, which CheckST rejects
          // because its node count equals N's.
          if (M_0.Count == 0 && nodes1.Nodes.Count == 0) return N;
          _concatSel(tmp, n.PresetNodes, M);
          M_0.Remove(n);
          // New preset nodes join both frontiers, but only if M does not already hold them, so
          // absorbed nodes are not revisited.
          _concatSel(M_0, n.PresetNodes, M);
          _concatSel(M_f, n.PresetNodes, M);
          ConcatSel(M, n.PresetNodes);
          if (nodes1.Nodes.Count != 1)
          {
            // d0 stops at 0, the distance of the start node itself.
            if (d0 > 0) d0--;

            nodes1.Clear();
          }
          nodes1.AddRange(getSetWithVal(M_0, d0, D_i));

        }
        else
        {
          if (nodes2.Nodes.Count == 1)
          {
            n = pick(M_f, nodes2);
          }
          else
          {
            if (nodes2.Nodes.Count > 0) n = pick(nodes2);
            else n = pick(M_f);
          }
          // End-side step mirrors the start side, expanding through postsets and lowering df.
          M_f.Remove(n);
            _concatSel(M_f, n.PostsetNodes, M);
          _concatSel(M_0, n.PostsetNodes, M);
          ConcatSel(M, n.PostsetNodes);

          if (nodes2.Nodes.Count != 1)
          {
            if (df > 0) df--;

            nodes2.Clear();
          }
          nodes2.AddRange(getSetWithVal(M_f, df, D_f));
        }
      }
      return M;
    }

    private static PNMLNode pick(IPNMLSelection X)
    {
      return X.Nodes.One;
    }

    private static PNMLNode pick(IPNMLSelection X, IPNMLSelection notIn)
    {
      return X.Except(notIn).Nodes.One;
    }
    
    /// <summary>
    /// Compares node membership in both directions; arcs in either selection are ignored.
    /// </summary>
    private bool setEqual(IPNMLSelection s1, PNMLSelection s2)
    {
      foreach (PNMLNode n in s1.Nodes)
      {
        if (!s2.Nodes.Contains(n)) return false;
      }
      foreach (PNMLNode n in s2.Nodes)
      {
        if (!s1.Nodes.Contains(n)) return false;
      }
      
      return true;
    }


    private static IPNMLSelection getSetWithVal(
      IPNMLSelection X, int val, StringToIntMapping d)
    {
      PNMLSelection S = new PNMLSelection(X.Net);

      foreach (PNMLNode n in X.Nodes)
      {
        // Nodes missing from the map are skipped; a node with -1 matches only when val is -1.
        if (d.exists(n.Id) && d[n.Id] == val) S.Add(n);
      }
      return S;
    }

    /// <summary>
    /// Returns Int32.MaxValue when no node has an entry, and -1 when any node in s is unreachable.
    /// </summary>
    private static int minimum(IPNMLSelection s, StringToIntMapping d)
    {
      int min = Int32.MaxValue;
      foreach (PNMLNode n in s.Nodes)
      {
        if (d.exists(n.Id) && d[n.Id] < min) min = d[n.Id];
      }

      return min;
    }


    private static void ConcatSel(PNMLSelection s1, IPNMLsRO<PNMLNode> s2)
    {
      foreach (PNMLNode n in s2)
        s1.Add(n);
    }

    /// <summary>
    /// Adds only nodes outside notin, used to keep factor frontiers from re-adding nodes already in
    /// M.
    /// </summary>
    private static void _concatSel(PNMLSelection s1, IPNMLsRO<PNMLNode> s2, PNMLSelection notin)
    {
      foreach (PNMLNode n in s2)
      {
        if(!notin.Contains(n))
          s1.Add(n);
      }
    }

    /// <summary>
    /// Breadth-first search backward over preset nodes, so each value counts arcs from the node to
    /// startnode; for p -&gt; t -&gt; f, t gets 1 and p gets 2.
    /// </summary>
    private static StringToIntMapping CompDistEnd(IPNMLSelectionRO sel, PNMLNode startnode)
    {
      StringToIntMapping color = new StringToIntMapping();
      StringToIntMapping dist = new StringToIntMapping();
      foreach (PNMLNode node in sel.Nodes)
      {
        color[node.Id] = 0;
        dist[node.Id] = -1;
      }
      color[startnode.Id] = 1;
      dist[startnode.Id] = 0;
      Queue q = new Queue();
      q.Enqueue(startnode);
      while (q.Count > 0)
      {
        PNMLNode u = (PNMLNode)q.Dequeue();
        foreach (PNMLNode pre in u.PresetNodes)
        {
          if (sel.Contains(pre) && color[pre.Id] == 0)
          {
            color[pre.Id] = 1;
            dist[pre.Id] = dist[u.Id] + 1;
            q.Enqueue(pre);
          }
        }
        color[u.Id] = 2;
      }
      return dist;
    }

    /// <summary>
    /// Compute the distance (unweighted path length) from startnode to all other nodes
    /// </summary>
    private static StringToIntMapping compDistInit(IPNMLSelection sel, PNMLNode startnode)
    {
      StringToIntMapping color = new StringToIntMapping();
      StringToIntMapping dist = new StringToIntMapping();
      foreach (PNMLNode node in sel.Nodes)
      {
        color[node.Id] = 0;
        dist[node.Id] = -1;
      }
      color[startnode.Id] = 1;
      dist[startnode.Id] = 0;
      Queue q = new Queue();
      q.Enqueue(startnode);
      while (q.Count > 0)
      {
        PNMLNode u = (PNMLNode)q.Dequeue();
        // Follows postset nodes, so distances run forward from startnode, the reverse of
        // CompDistEnd.
        foreach (PNMLNode pre in u.PostsetNodes)
        {
          if (sel.Contains(pre) && color[pre.Id] == 0)
          {
            color[pre.Id] = 1;
            dist[pre.Id] = dist[u.Id] + 1;
            q.Enqueue(pre);
          }
        }
        color[u.Id] = 2;
      }
      return dist;
    }


    /// <summary>
    /// Assumes that N is connected and M must be a connected subgraph of N
    /// Replaces M in N with a place (transition)
    /// and all arcs/transitions in G-M connected to M will be connected to the new node
    /// </summary>
    private static IPNMLSelection Quotient(IPNMLSelectionRO N, IPNMLSelectionRO M)
    {
      IPNMLSelection result;
      // A one-node factor, a factor without a unique start or end, or one whose start and end
      // differ in being places, leaves a copy of N unchanged.
      if (M.Nodes.Count == 1)
      {
        result = new PNMLSelection(N.Net);
        result.AddRange(N);
        return result;
      }
      IPNMLModifier aware;
      aware = new UniqueStarting();
      IPNMLSelection tmp;
      tmp = aware.Execute(M);
      result = new PNMLSelection(N.Net);
      if (!tmp.IsSingleton)
      {
        result.AddRange(N); 
        return result;
      }
      PNMLNode s = tmp.Nodes.One;
      aware = new UniqueEnding();
      tmp = aware.Execute(M);
      if (!tmp.IsSingleton)
      {
        result.AddRange(N); return result;
      }
      PNMLNode t = tmp.Nodes.One;

      if ( ((s is PNMLRefOrPlace) && !(t is PNMLRefOrPlace))
        || (!(s is PNMLRefOrPlace) && (t is PNMLRefOrPlace)))
      {
        result.AddRange(N);
        return result;
      }



      // Removes every element of M from the result before adding the single replacement node at
      // M's center.
      result.Clear();
      result.AddRange(N);
      foreach (PNMLElement n in M)
        result.Remove(n);
      if (s is PNMLRefOrPlace)
      {
        // The new place named n takes over s's preset connections and t's postset connections,
        // with arc types passed to PNMLConnectHereWithType.Connect.
        PNMLPlace p = new PNMLPlace(false, false, M.Center, PNMLRefOrPlace.DefaultSize, N.Net);
        p.Name = "n";
        result.Add(p);
        foreach (PNMLNode pre in s.PresetNodes)
        {
          result.AddRange(PNMLConnectHereWithType.Connect(p, pre, "outflow"));
        }
        foreach (PNMLNode post in t.PostsetNodes)
        {
          result.AddRange(PNMLConnectHereWithType.Connect(p, post, "inflow"));
        }
      }
      else
      {
        // When s is neither a place-type node nor a transition, no replacement node is added and M
        // simply disappears from the result.
        if (s is PNMLTransition)
        {
          PNMLTransition tr = new PNMLTransition(false, M.Center, PNMLNode.DefaultSize, N.Net);
          tr.Name = "n";
          result.Add(tr);
          foreach (PNMLNode pre in s.PresetNodes)
          {
            result.AddRange(PNMLConnectHereWithType.Connect(tr, pre, "inflow"));
          }
          foreach (PNMLNode post in t.PostsetNodes)
          {
            result.AddRange(PNMLConnectHereWithType.Connect(tr, post, "outflow"));
          }
        }
      }
      // Deletes M's nodes from the underlying net, which is why Applies works on a copy of the
      // caller's selection.
      foreach (PNMLNode n in M.Nodes) n.Delete();
      return result;
      
    }

    private static bool CheckSMMG(IPNMLSelectionRO N)
    {
      IPNMLModifier aware;
      aware = new UniqueStarting();
      IPNMLSelection tmp = aware.Execute(N);
      if (!tmp.IsSingleton)
      {
        return false;
      }
      PNMLNode s = tmp.Nodes.One;
      aware = new UniqueEnding();
      tmp = aware.Execute(N);
      if (!tmp.IsSingleton)
        return false;
      PNMLNode t = tmp.Nodes.One;
      // Exact runtime types must match, so a start and end of different node subclasses are
      // rejected even if both are place-like.
      if (t.GetType() == s.GetType())
      {
        if (s is PNMLRefOrPlace)
        {
          aware = new StateMachineCheck();
          // Place-bounded nets are checked as state machines, transition-bounded ones as acyclic
          // marked graphs.
          return aware.Applies(N);
        }
        else
        {
          if (s is PNMLTransition)
          {
            IPNMLProperty mg = new PNMLAcyclicMarkedGraphTest();
            return mg.Applies(N);
          }
          else return false;
        }
      }
      else return false;

    }

  } // class STNetCheck
} // namespace PNMLWorkflow 
