/*
 * Enumerates every mapping of a pattern of nodes and arcs onto a set of range nodes and their
 * connecting arcs. All seeds one empty embedding and hands each pattern element to ExtendedWith,
 * which collects every extension of every current embedding that IsExtensibleTo accepts. The
 * result is then counted, sampled or enumerated.
 */
using System.Diagnostics.CodeAnalysis;
using PNML;
using PNML.Collections;
using PNMLUtilities;

namespace PNMLModifiers.Collections
{
  public class PNMLValidEmbeddings
    : PNMLs<PNMLEmbedding>
  {
    /// <summary>
    /// Nodes that pattern elements may be mapped to.
    /// </summary>
    private readonly IPNMLEnumerable<PNMLNode>            _range;

    /// <summary>
    /// Holds the embeddings that Count, Any and GetEnumerator read.
    /// </summary>
    private readonly PNMLs<PNMLEmbedding> _embeddings = new PNMLs<PNMLEmbedding>();

    private PNMLValidEmbeddings
      (IPNMLEnumerable<PNMLNode> range)
    {
      _range = range;
    }

    /// <summary>
    /// Gives an empty collection over the given range, so Count is zero.
    /// </summary>
    public static PNMLValidEmbeddings None
      (IPNMLEnumerable<PNMLNode> range)
      => new PNMLValidEmbeddings(range);

    //---------------------------------------------------------------------
    private PNMLValidEmbeddings ExtendedWith
      (PNMLElement src)
    {
      var ret = new PNMLValidEmbeddings(_range);
      foreach
        (var emb
          in
            this._embeddings)
      {
        // An element that is neither a node nor an arc adds no extensions, so the result becomes
        // empty.
        if(src is PNMLNode)
        {
          foreach
            (var range in _range)
          {
            // Each embedding yields at most one extension per range node, so two pattern nodes
            // over three range nodes give at most 9 embeddings.
            if(emb.IsExtensibleTo
                 (src,
                  range)){
              ret._embeddings.Add
                (new PNMLEmbedding
                  (emb,
                   src,
                   range));
            }
          }
        }
        else if(src is PNMLArc)
        {
          foreach
            (var range in
              _range)
          {
            // A pattern arc's candidate images are the arcs connected to range nodes, and the
            // foreach casts each one to PNMLTransPlaceArc.
            foreach
              (PNMLTransPlaceArc toRange in 
                range.ConnectingArcs)
            {
              if(emb.IsExtensibleTo
                   (src,
                    toRange))
              {
                ret._embeddings.Add
                  (new PNMLEmbedding
                    (emb,
                     src,
                     toRange));
              }
            }
          }
        }
      }
      return ret;
    }

    //---------------------------------------------------------------------
    public static PNMLValidEmbeddings All
      (IPNMLEnumerable< PNMLElement>
         pattern,
       IPNMLEnumerable<PNMLNode>  
         range,
       bool injectiveOnly)
    {
      // Starts from one empty embedding, so an empty pattern gives exactly one embedding.
      var ret = new PNMLValidEmbeddings(range);
      // The injectiveOnly flag is passed only to this seed embedding.
      ret._embeddings.Add(new PNMLEmbedding(injectiveOnly));
      foreach(var domain in pattern)
      {
        // Each pattern element is added in turn; once no embedding is left, the result stays
        // empty.
        ret
          = ret.ExtendedWith
            (domain);
      }
      return ret;
    }

    //---------------------------------------------------------------------
    public  int Count
      => _embeddings.Count;

    /// <summary>
    /// Picks one embedding using the supplied random generator.
    /// </summary>
    public PNMLEmbedding Any
      (IUniform01RandomGenerator
         gen)
      => _embeddings.Any(gen);

    public new IPNMLEnumerator<PNMLEmbedding> GetEnumerator()
      => _embeddings.GetEnumerator();
  } // class PNMLValidEmbeddings
}
