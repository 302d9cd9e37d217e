/*
 * Holds modifiers as Hashtable keys with strictly positive double weights. A missing key means
 * weight 0, and SetWeight with 0 or less deletes the entry. TotalWeight sums weights by
 * enumerating the keys, and Any uses that sum for a weighted random pick. Enumeration follows the
 * Hashtable's order, not insertion order.
 */
using PNMLUtilities;
namespace PNMLModifiers.Collections
{
	public sealed class PNMLIModifierWeightedSet : IPNMLIModifierWeightedSet
	{
		private System.Collections.Hashtable _weights = new System.Collections.Hashtable();

		public bool IsEmpty
		{
			get
			{
				return _weights.Count == 0;
			}
		}

		public void Clear()
		{
			// A new table is built instead of clearing the old one, so enumerators created earlier
			// keep walking the old contents.
			_weights = new System.Collections.Hashtable();
		}

		public double Weight(IPNMLModifier elem)
		{
			try
			{
				if (_weights.ContainsKey(elem))
				{
					return (double) _weights[elem];
				}
				return 0;
			}
			catch (System.Exception)
			{
				return 0;
			}
		}

		public void SetWeight(IPNMLModifier elem, double n)
		{
			try
			{
				_weights.Remove(elem);
			}
			catch (System.Exception)
			{
			}
			if (n > 0)
			{
				_weights.Add(elem, n);
			}
		}

		public double TotalWeight
		{
			get
			{
				double total = 0;
				foreach (var e in this)
				{
					total += Weight(e);
				}
				return total;
			}
		}

		public IPNMLModifier Any(IUniform01RandomGenerator gen)
		{
			// Roulette pick: with weights a=1 and b=3 in that order and u 0.5, w is 2. The running
			// sum is 1 after a and 4 after b, so b is returned. An empty set returns null.
			var w = gen.NextDouble * TotalWeight;
			double c = 0;
			foreach (var e in this)
			{
				c += Weight(e);
				if (c >= w)
				{
					return e;
				}
			}
			return null;
		}

		public void AddWeightedSet(IPNMLIModifierWeightedSetReadOnly weightedSet)
		{
			// Keys are copied first so that passing this set itself does not change the table
			// under a live enumeration; in that case every weight doubles.
			var elems = new System.Collections.Generic.List<IPNMLModifier>();
			foreach (var e in weightedSet)
			{
				elems.Add(e);
			}
			foreach (var e in elems)
			{
				SetWeight(e, Weight(e) + weightedSet.Weight(e));
			}
		}

		public IPNMLIModifierEnumerator GetEnumerator()
		{
			return new IPNMLModifierEnumerator(this);
		}

		private class IPNMLModifierEnumerator : IPNMLIModifierEnumerator
		{
			protected readonly System.Collections.IEnumerator _uEnumerator;

			public IPNMLModifierEnumerator(PNMLIModifierWeightedSet pb)
			{
				_uEnumerator = pb._weights.GetEnumerator();
			}

			public virtual bool MoveNext()
			{
				return _uEnumerator.MoveNext();
			}

			public void Reset()
			{
				_uEnumerator.Reset();
			}

			public IPNMLModifier Current
			{
				get
				{
					return (IPNMLModifier) ((System.Collections.DictionaryEntry) _uEnumerator.Current).Key;
				}
			}
		}
	}
}
