using System;
using PNML;
using PNML.Collections;
using System.Drawing;
using PNMLProperties;

namespace PNMLModifiers
{
  /// <summary>
  /// A PNMLModifier that, when there a places selected, 
  /// replaces these places by PNMLTransitions of type Xor,
  /// and adds a PNMLPlace between each pair of transition and its neigbours.
  /// </summary>
  public class PNMLPlace2Xor : PNMLModifier
  {
    /// <summary>
    /// Replaces the given elements of the net by instances of the same type of their copies
    /// that are connected.
    /// </summary>
    public abstract class PNMLDocumentTransformed : PNMLDocument
    {
      protected abstract void Initialize();

      /// <summary>
      /// Initialize runs before any derived constructor body, so fields it sets exist when the copy
      /// starts. Field initializers of derived classes also run before it.
      /// </summary>
      protected PNMLDocumentTransformed(PNMLDocument doc)
      {
        Initialize();
      }
    }

    /// <summary>
    /// Add elements in Referred case by cases, resolving source/target by recursion.
    /// </summary>
    public abstract class PNMLDocumentTransformedByElement : PNMLDocumentTransformed
    {
      protected abstract void AddForElement(PNMLElement elem, IPNMLNet result);

      protected PNMLDocumentTransformedByElement(PNMLDocument doc) 
        : base(doc)
      {
        // Referred elements come before references, so nodes are mapped before the arcs and refs
        // that point at them.
        AddForNet(doc, this);
      }

      protected void AddForNet(IPNMLNet net, IPNMLNet result)
      {
        foreach (var elem in net.ReferredThenRefsWithVirtual)
          AddForElement(elem, result);
      }
    }

    /// <summary>
    /// Translate and copy all elements.
    /// Subnets are copied as well.
    /// </summary>
    class PNMLDocumentCopy : PNMLDocumentTransformedByElement
    {
      protected internal PNMLBijection<PNMLElement,PNMLElement> m_old2new;
      public PNMLDocumentCopy(PNMLDocument doc) : base(doc) { }
      protected override void Initialize()
      {
        m_old2new = new PNMLBijection<PNMLElement,PNMLElement>();
      }

      protected override void AddForElement(PNMLElement elem, IPNMLNet result)
      {
        // Needed because the base constructor calls this method before some derived constructors
        // have run.
        if(m_old2new == null)
          m_old2new = new PNMLBijection<PNMLElement,PNMLElement>();
        // Each element is copied once, even when it is reached again by recursion.
        if (m_old2new.Domain.Contains(elem))
          return;
        elem.CopyToUsing(result, m_old2new);
	  // Stops here when the copy did not produce a mapping.
	  if (!m_old2new.Domain.Contains(elem))
		  return;
        if (elem is PNMLPage &&
          m_old2new.Of(elem) is PNMLPage  )
        {
          // Copies the contents of a page into the copied page.
          AddForNet(
            ((PNMLPage)elem).net,
            ((PNMLPage)m_old2new.Of(elem)).net
            );
        }
      }
    }

    /// <summary>
    /// Same as PNMLDocumentCopy but places are replaced by Xor transition, and a new place is inserted between it and each of its neighbours, unless the neighbour is a place as well.
    /// </summary>
    class PNMLDocumentPlaceToXor : PNMLDocumentCopy
    {
      PNMLBijection<PNMLElement,PNMLElement> _arc2place;
      public PNMLDocumentPlaceToXor(PNMLDocument doc) : base(doc) {}
      protected override void Initialize()
      {
        base.Initialize();
        _arc2place =
          new PNMLBijection<PNMLElement,PNMLElement>();
      }

      protected override void AddForElement(
        PNMLElement elem,
        IPNMLNet result)
      {
        if (elem is PNMLPlace)
        {
          PNMLPlace place = elem as PNMLPlace;
          // Only places with more than one input or more than one output arc become Xor
          // transitions.
          if (place.InputArcsWithVirtual.IsEmpty == false &&
              place.InputArcsWithVirtual.IsSingleton == false ||
              place.OutputArcsWithVirtual.IsEmpty == false &&
              place.OutputArcsWithVirtual.IsSingleton == false)
          {
            PNMLTransition xor0 =
              new PNMLTransition(
                true, place.Center, PNMLTransition.DefaultSize, result);
            // Maps the place to the transition so that the arcs to it are recognized later.
            m_old2new.SetOf(elem, xor0);
            xor0.Name = place.Name;
            xor0.Description = place.Description;
            foreach (PNMLArc a in place.ConnectingArcsWithVirtual)
            {
              Point newPlaceCenter;

              if (a.sourceNode == place)
              {
                // Each new place sits halfway between the old place center and the arc's adjacent
                // point, e.g. centers 10 and 30 give 20.
                newPlaceCenter = new Point(
                  Convert.ToInt32((place.cX + a.SourceAdjacentPoint.X) / 2),
                  Convert.ToInt32((place.cY + a.SourceAdjacentPoint.Y) / 2)
                  );
              }
              else
              {
                newPlaceCenter = new Point(
                  Convert.ToInt32((place.cX + a.TargetAdjacentPoint.X) / 2),
                  Convert.ToInt32((place.cY + a.TargetAdjacentPoint.Y) / 2)
                  );
              }
              PNMLPlace newPlace =
                new PNMLPlace(
              place.IsStore, place.IsCaseSensitive,
                  newPlaceCenter, place.Dimension, result);
              // The arc from the Xor to the new place takes the opposite direction type and swaps
              // the token counts of the original arc.
              PNMLTransPlaceArc arc =
                new PNMLTransPlaceArc(
                  PNMLTransPlaceArc.OppositeFullType(a.FullType),
                  xor0, newPlace);
              arc.SetNrTokensConsumed(a.NrTokensProduced);
              arc.SetNrTokensProduced(a.NrTokensConsumed);
              _arc2place.SetOf(a, newPlace);
            }
            return;
          }
        }
        else if (elem is PNMLTransPlaceArc)
        {
          PNMLTransPlaceArc arc = elem as PNMLTransPlaceArc;
          if (m_old2new.Domain.Contains(arc.placeNode) &&
            m_old2new.Of(arc.placeNode) is PNMLTransition)
          {
            // if reachable but translation is not place (pointless code, but easier to understand) => its xor
            PNMLTransition xor = m_old2new.Of(arc.placeNode) as PNMLTransition;
            // Temporarily maps the place to the new place of this arc, so the copied arc connects
            // its neighbour to that place.
            m_old2new.SetOf(arc.placeNode, _arc2place.Of(arc));
            base.AddForElement(arc, result);
            // recover the mapping
            m_old2new.SetOf(arc.placeNode, xor);
            return;
          }
        }
        else if(elem is PNMLReferencePlace)
		{
		  PNMLReferencePlace refPlace = elem as PNMLReferencePlace;
		  if(m_old2new.Domain.Contains(refPlace.Ref)
			   && m_old2new.Of(refPlace.Ref) is PNMLTransition) 
		  {
			// if reachable but translation is not place (pointless code, but easier to understand) => its xor
              PNMLTransition xor = m_old2new.Of(refPlace.Ref) as PNMLTransition;
              // A reference place is redirected the same way, through the arc it stands for.
              m_old2new.SetOf(refPlace.Ref, _arc2place.Of(refPlace.Arc));
			base.AddForElement(refPlace, result);
			// recover the mapping
              m_old2new.SetOf(refPlace.Ref, xor);
		  return;
		  }
		}
        base.AddForElement(elem, result); 
      }
    }

    /// <summary>
    /// PNMLDocumentTransformer: the type of transforming functions in this case.
    /// </summary>
    /// <param name="doc">PNMLDocument to transform</param>
    /// <returns>transformed document</returns>
    public delegate PNMLDocument PNMLDocumentTransformer(PNMLDocument doc);

    public override bool Applies(IPNMLSelectionRO sel)
    {
      // Always applies, whatever the selection.
      return true;
    }

    public override void Apply(IPNMLSelection sel)
    {
      PNMLDocument doc;
      // The transformed document is built, and its content takes the place of the current one's.
      doc =
        new PNMLDocumentPlaceToXor(sel.Net.Document);
      foreach (PNMLNode node in sel.Net.Document.Nodes.Clone()) node.Delete();
      ((PNMLNet) doc).CopyToUsing(sel.Net.Document, new PNMLBijection<PNMLElement,PNMLElement>());
      sel.Clear();
      sel.Add(sel.Net.Document.Nodes.One);
      // The selection ends up empty after the transformation.
      sel.Clear();
    }
  }
}
