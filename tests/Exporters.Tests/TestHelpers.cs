using System.Collections.Generic;
using PNML.Collections;

namespace Exporters.Tests
{
    static class TestHelpers
    {
        /// <summary>The members of a PNML collection, in its order.</summary>
        public static List<T> L<T>(this IPNMLEnumerable<T> items) where T : class
        {
            var list = new List<T>();
            foreach (var item in items)
                list.Add(item);
            return list;
        }
    }
}
