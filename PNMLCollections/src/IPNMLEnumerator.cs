namespace PNML.Collections
{
    /// <summary>
    /// Current is only meaningful after MoveNext has returned true.
    /// </summary>
    public interface IPNMLEnumerator<T> where T : class
    {
        /// <summary>
        /// Current member in the iteration.
        /// </summary>
        T Current { get; }

        /// <summary>
        /// Move pointer one member ahead and return whether that changes the Current, i.e. whether there is a Current left.
        /// </summary>
        bool MoveNext();

        /// <summary>
        /// Back to the initial state, as before the first MoveNext.
        /// </summary>
        void Reset();
    }
}
