using System;
using System.Linq;

using PNML;

using PNMLProperties;

using PNMLClassChecks;

namespace PNMLWorkflow
{
  /// <summary>
  /// Determines whether the selection N is marked graph
  /// with a DAG as undeliying graph.
  /// </summary>
  public class PNMLAcyclicMarkedGraphTest : PNMLProperty
  {
    /// <summary>
    /// Needs a node with no predecessor inside the selection. If every node has one, the finite
    /// selection holds a cycle, and an empty selection has no such node; both return false.
    /// </summary>
    public override bool Applies(IPNMLSelectionRO sel)
    {
      PNMLNode n = null;
      foreach (PNMLNode node in sel.Nodes)
      {
        bool found = true;
        foreach (PNMLNode nn in node.PresetNodes)
        {
          // Preset nodes outside the selection do not count; found stays true only when none lie
          // inside it.
          found = !sel.Contains(nn);
          if (!found) break;
        }
        if (found)
        {
          n = node;
          break;
        }
      }
      if (n == null) return false;

      IPNMLProperty isMG = new MarkedGraphCheck();
      bool noBackArcs = DFSWithNoBackArcs(sel, n);
      bool isMarkedGraph = isMG.Applies(sel);
      return (noBackArcs) && isMarkedGraph;
    }

    /// <summary>
    /// assumes startnode is a node with no preset nodes in the
    /// selection and checks whether the selection
    /// when viewed as a graph is a DAG
    /// </summary>
    protected bool DFSWithNoBackArcs(IPNMLSelectionRO sel, PNMLNode startnode)
    {
      // 0 white
      // 1 gray
      // 2 black
      StringToIntMapping color = new StringToIntMapping();
      foreach (PNMLNode node in sel.Nodes)
      {
        color[node.Id] = 0;
      }

      bool res = DFSVisitNode(startnode, sel, color);

      // A back arc reached from the start node is a cycle, so the selection is not a DAG.
      if (res) return false;

      // Nodes not reachable from the start node are still white; visit them too so cycles
      // elsewhere are caught.
      foreach (PNMLNode node in sel.Nodes)
      {
        if (color[node.Id] == 0)
        {
          bool backflow = DFSVisitNode(node, sel, color);
          if (backflow) return false;
        }
      }

      return true;
    }


    /// <summary>
    /// the visit function of the DFS traversal
    /// using white-gray-black coloring
    /// returns when a cycle (back arc) is detected
    /// </summary>
    protected bool DFSVisitNode(PNMLNode n, IPNMLSelectionRO sel, StringToIntMapping color)
    {
      color[n.Id] = 1;
      // Gray marks nodes on the current DFS path, so meeting a gray node is a back arc. Black
      // nodes are finished and skipped, so each node is expanded only once.
      foreach (PNMLNode pre in n.PostsetNodes)
      {
        if (sel.Contains(pre))
        {
          if (color[pre.Id] == 0)
          {
            bool oftree = DFSVisitNode(pre, sel, color);
            if (oftree) return true;
          }
          else if (color[pre.Id] == 1)
          {
            return true;
          }
        }
      }
      color[n.Id] = 2;
      return false;
    }

    /// <summary>
    /// "!" marks a neighbour inside the selection and "?" one outside, e.g. "pre(t1) = {!p1,?p2,}".
    /// </summary>
    protected string printNet(IPNMLSelectionRO sel)
    {
      string r = "";
      foreach (PNMLNode n in sel.Nodes)
      {
        r += "pre(" + n.Id + ") = {";
        foreach (PNMLNode pre in n.PresetNodes)
        {
          if (sel.Contains(pre)) r += "!" + pre.Id + ",";
          else r += "?" + pre.Id + ",";
        }
        r += "}" + Environment.NewLine + "post(" + n.Id + ") = {";
        foreach (PNMLNode post in n.PostsetNodes)
        {
          if (sel.Contains(post)) r += "!" + post.Id + ",";
          else r += "?" + post.Id + ",";
        }
        r += "}" + Environment.NewLine;
      }

      return r;
    }


  }
}
