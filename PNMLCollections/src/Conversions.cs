/*
 * Extension methods that reshape mappings and nested collections built from the set and mapping
 * types. Unnest merges inner sets into one set. NestRange turns each image into a one-member set.
 * Converse over set-valued mappings builds the inverse relation, and the plain-mapping Converse
 * chains NestRange into it. Every method builds a fresh PNMLs or PNMLMapping for its result.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace PNML.Collections
{
    public static class Conversions
    {
        /// <summary>
        /// Flatten a sequence of sequences into a single set.
        /// </summary>
        public static IPNMLs<T>
            Unnest<T>(this IPNMLEnumerable<IPNMLs<T>> tss)
            where T : class
        {
            // A PNMLs result drops repeats, so an element found in several inner sets appears
            // once, at the position of its first occurrence.
            var res = new PNMLs<T>();
            foreach (var list in tss)
                res.AddRange(list);

            return res;
        }

        /// <summary>
        /// Wrap each image of the mapping into a set of its own.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        public static IPNMLMapping<S, IPNMLs<T>> 
            NestRange<S,T>(this IPNMLMapping<S,T> map) 
            where S : class
            where T : class
        {
            var res = new PNMLMapping<S, IPNMLs<T>>();
            // Domain order is kept, and each image gets its own new set, so editing one image set
            // later leaves the others alone.
            foreach (var el in map.Domain)
            {
                var elems = new PNMLs<T>();
                elems.Add(map.Of(el));
                res.SetOf(el, elems);
            }
            return res;
        }

        /// <summary>
        /// S and T are exchanged.
        /// </summary>
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        public static IPNMLMapping<T, IPNMLs<S>> 
            Converse<S,T>(this IPNMLMapping<S,IPNMLs<T>> map) 
            where S : class
            where T : class
        {
            // Inverts a relation: for each pair (e, d) with d in the image of e, e is added to the
            // image of d. Example: a maps to {x, y} and b maps to {y}; the result maps x to {a}
            // and y to {a, b}. An element whose image set is empty does not appear in the result.
            var res = new PNMLMapping<T, IPNMLs<S>>();

            foreach (var e in map.Domain)
                foreach (var d in map.Of(e))
                {
                    // The first time an image is seen it gets an empty set, so the Add below has a
                    // target; Of would return null otherwise.
                    if (!res.Domain.Contains(d))
                        res.SetOf(d, new PNMLs<S>());
                    res.Of(d).Add(e);
                }

            return res;
        }

        /// <summary>
        /// Nest all and exchange.
        /// </summary>
        public static IPNMLMapping<T, IPNMLs<S>> 
            Converse<S,T>(this IPNMLMapping<S,T> map) 
            where S : class
            where T : class 
        {
            // Example: a to x and b to x first becomes a to {x} and b to {x}, then x to {a, b}.
            return Converse(NestRange(map));
        }
    }
}
