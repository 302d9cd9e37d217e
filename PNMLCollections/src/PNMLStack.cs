/*
 * Two stacks over PNMLSequence's list. PNMLStack pops by removing the last member. PNMLUpStack
 * keeps popped members and moves a cursor, current, that counts the members below it. Pop and
 * Unpop step the cursor back and forth, and Add first discards everything at or above the cursor.
 */
namespace PNML.Collections
{
    public class PNMLStack<T> : PNMLSequence<T>, IPNMLStack<T> where T : class
    {
        public T Pop()
        {
            if (IsEmpty)
                return null;

            var lastIndex = list.Count - 1;
            var res = list[lastIndex];
            RemoveAt(lastIndex);

            return res;
        }
    }

    public class PNMLUpStack<T> : PNMLSequence<T>, IPNMLUpStack<T> where T : class
    {
        private int current = 0;

        public override void Add(T item)
        {
            // Members from index current onward are dropped before the new
            // one goes in.
            for (var i = list.Count - 1; i >= current; i--)
                RemoveAt(i);

            // Example: after adding a, b and c the cursor is 3; Pop returns c and leaves the
            // cursor at 2; adding d then removes c, leaving a, b, d with the cursor at 3.
            current++;
            base.Add(item);
        }

        public T Pop()
        {
            if (IsEmpty || current <= 0)
                return null;

            current--;
            // The member is returned but stays in the list, so Unpop can give it back.
            return list[current];
        }

        public T Unpop()
        {
            if (IsEmpty || current >= list.Count)
                return null;

            return list[current++];
        }
    }
}
