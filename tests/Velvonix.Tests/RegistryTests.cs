/*
 * Exercises the registry-backed string list and observables. Each test takes a fresh key, writes
 * through one instance and reads back through a new instance on the same key. It ends by setting
 * ObjectByString.Default[key] to null.
 */
using System;
using System.Collections.Generic;
using PNMLUtilities;
using Velvonix.Registry;
using Xunit;

namespace Velvonix.Tests
{
    /// <summary>
    /// The preferences and the recent-documents list kept in the registry: what a later session
    /// (a new instance on the same name) reads back.
    /// </summary>
    public class RegistryTests
    {
        /// <summary>
        /// "N" formats the GUID as 32 hex digits without hyphens, so each test works on a key of
        /// its own.
        /// </summary>
        static string Key() { return "test" + Guid.NewGuid().ToString("N"); }

        static List<string> Items(HCKUStringList l)
        {
            var r = new List<string>();
            foreach (string s in l) r.Add(s);
            return r;
        }

        [Fact]
        public void RecentDocumentsAreNewestFirstWithoutRepeatsAndAtMostTheMaximum()
        {
            var key = Key();
            var mru = new HCKUStringList(key, 3);
            // With room for 3: a, b and c fill the list; adding a again moves it to the front; d
            // then pushes out b, the oldest, which gives d, a, c.
            foreach (var f in new[] { "a", "b", "c", "a", "d" }) mru.Add(f);
            Assert.Equal(new[] { "d", "a", "c" }, Items(mru));

            mru.RemoveIfPresent("a");
            // Removing an absent entry changes nothing, and a new list on the key reads d, c.
            mru.RemoveIfPresent("x");
            Assert.Equal(new[] { "d", "c" }, Items(new HCKUStringList(key, 3)));
            ObjectByString.Default[key] = null;
        }

        [Fact]
        public void APreferenceIsReadBackUntilItIsUndefined()
        {
            var key = Key();
            new HKCUBooleanObservable(key, true).Value = false;
            var next = new HKCUBooleanObservable(key, true);
            Assert.False(next.Value);
            Assert.True(next.IsDefined);

            // Once undefined, Value falls back to the default true, and a new instance on the key
            // finds nothing stored.
            next.IsDefined = false;
            Assert.True(next.Value);
            Assert.False(new HKCUBooleanObservable(key, true).IsDefined);

            var d = Key();
            new HKCUDoubleObservable(d, 1).Value = 1.5;
            Assert.Equal(1.5, new HKCUDoubleObservable(d, 1).Value);
            ObjectByString.Default[d] = null;
        }

        [Fact]
        public void AWrappedFlagIsSetThroughTheWrapperAndReadBack()
        {
            var key = Key();
            var flag = new BooleanObservable(false);
            var wrapper = new AsHKCUBooleanObservable(key, flag);
            int told = 0;
            wrapper.AddObserver(() => told++);

            wrapper.Value = true;
            Assert.True(flag.Value);
            flag.Value = false;
            Assert.False(wrapper.Value);
            // Two notices: one for the set through the wrapper, and one for the direct change of
            // the wrapped flag.
            Assert.Equal(2, told);

            wrapper.Value = true;
            var other = new BooleanObservable(false);
            // Wrapping another flag on the same key loads the stored true into it.
            new AsHKCUBooleanObservable(key, other);
            Assert.True(other.Value);
            ObjectByString.Default[key] = null;
        }
    }
}
