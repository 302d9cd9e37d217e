/*
 * A string-keyed mapping whose keys are normalized on both read and write. Each run of non-word
 * characters becomes one space and the result is lower-cased, so keys differing only in
 * punctuation or case share an entry.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Text.RegularExpressions;

namespace PNML.Collections 
{
    /// <summary>
    /// Maps keys after replacing each run of non-word characters by a single space and ignoring case.
    /// </summary>
    public abstract class NormalizedStringMapping<T> : PNMLMapping<string, T> where T : class
    {
        private static readonly Regex normalized_nonWordChars =
            new Regex(@"\W+",
                      RegexOptions.IgnoreCase | RegexOptions.Compiled | RegexOptions.CultureInvariant);

        private static string normalized(string name)
        {
            // Null is treated as an empty name. Example: "Foo--bar " becomes "foo bar " (the
            // trailing run still becomes a space; nothing is trimmed).
            return normalized_nonWordChars.Replace(name ?? "", " ").ToLower();
        }

        public override T Of(string name)
        {
            return base.Of(normalized(name));
        }

        public override void SetOf(string name, T obj)
        {
            name = normalized(name);
            // Only a null or empty name normalizes to "", and such a write is silently ignored.
            if (name == "")
                return;

            base.SetOf(name, obj);
        }
    }
}
