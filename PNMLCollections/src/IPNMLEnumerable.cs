namespace PNML.Collections
{
    /// <summary>
    /// This is what could normally be "System.Collections.Generic.IEnumerable" rather than using "yield return", i.e., an inverted enumerator.
    /// </summary>
    public interface IPNMLEnumerable<T> where T : class
    {
        /// <summary>
        /// Implementations may return a shared enumerator, so callers should not assume each call
        /// starts fresh.
        /// </summary>
        IPNMLEnumerator<T> GetEnumerator();
    }
}
