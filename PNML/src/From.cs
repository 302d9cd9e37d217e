/*
 * Collects a typed sequence of net elements into a PNMLSelection bound to the first element's
 * container; an empty sequence yields an empty selection on a new document.
 */
namespace PNML
{
    using PNML.Collections;

    public static class From<T>
        where T : PNMLElement
    {
        public static IPNMLSelection ToSelection(IPNMLEnumerable<T> elems)
        {
            PNMLSelection sel = null;
            foreach (T elem in elems)
            {
                if (sel == null)
                    sel = new PNMLSelection(elem);
                else
                    sel.Add(elem);
            }
            
            return sel != null ? sel : new PNMLSelection((IPNMLNet) new PNMLDocument());
        }
    }
}
