/*
 * Base for node maps, which owns a Hashtable that reset empties so the map can be reused.
 */
using System.Collections;

namespace PNMLClassChecks
{
    public abstract class PNMLMapping
    {
        protected PNMLMapping() { m_map = new Hashtable(); }
        public void reset() { m_map.Clear(); }
        protected Hashtable m_map;
    }
}
