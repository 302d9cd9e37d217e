/*
 * A set built on PNMLSequence: Add skips an element already contained, so AddRange and other Add
 * callers drop repeats while insertion order stays.
 */
using System.Diagnostics.CodeAnalysis;
using PNMLUtilities;

namespace PNML.Collections
{
    [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "Set")]
    public class PNMLs<T> : PNMLSequence<T> where T : class
    {
        public override void Add(T item)
        {
            if (Contains(item))
                return;
            
            base.Add(item);
        }
    }
}
