/*
 * A tree node that is itself a PNMLs of child trees and holds one node value fixed at
 * construction. Because Tree does not override equality, adding the same child object twice keeps
 * one copy.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using PNMLUtilities;

namespace PNML.Collections
{
    /// <summary>
    /// Like Tree<Tree<Tree... T>>>, actually an extension of a set.
    /// </summary>
    public class Tree<T> : PNMLs<Tree<T>> 
    {
        private readonly T _nodeValue;

        public T NodeValue
        {
            get { return _nodeValue; }
        }

        public Tree(T nodeValue)
        {
            _nodeValue = nodeValue;
        }
        
        /// <summary>
        /// Lazily yields this node, then each child's whole subtree in child order; e.g. root r
        /// with children a (which has child c) and b gives r, a, c, b.
        /// </summary>
        public IEnumerable<Tree<T>> WithSubTreesInPreorder {
            get 
            {
                yield return this;

                foreach (var tr in this)
                    foreach (var ss in tr.WithSubTreesInPreorder)
                        yield return ss;
            }
        }
    }
}
