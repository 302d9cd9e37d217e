/*
 * An integer map keyed by node, where the setter adds a new entry or overwrites an existing one.
 */
using System;
using PNML;

namespace PNMLClassChecks
{
    public class PNMLIntegerMapping : PNMLMapping
    {
        public PNMLIntegerMapping() : base() { }
        public virtual int this[PNMLNode n]
        {
            get
            {
                // A missing key yields null from the Hashtable, and unboxing null throws, so a
                // node with no entry reads as 0.
                try { return (int)m_map[n]; }
                catch (Exception) { return 0; }
            }
            set
            {
                if (m_map.ContainsKey(n))
                {
                    m_map[n] = value;
                    return;
                }
                m_map.Add(n, value);
            }
        }
    }
}
