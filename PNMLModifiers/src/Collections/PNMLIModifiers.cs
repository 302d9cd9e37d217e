/*
 * Stores modifiers in an ArrayList, keeping insertion order while refusing null and duplicates
 * under Equals, so each value appears at most once. Reads (Contains, Count, random Any) and writes
 * all act on that one list. Clone builds an independent list holding the same modifier objects.
 */
using PNMLUtilities;
namespace PNMLModifiers.Collections
{
	public class PNMLIModifiers : IPNMLModifierEnumerable, IPNMLIModifiersCountable, IPNMLIModifiersCountableRO, IPNMLIModifiers, IPNMLIModifiersRO, IPNMLIModifiersWO
	{
		public void Add(IPNMLModifier value)
		{
			if (value != null && !Contains(value))
			{
				list.Add(value);
			}
		}

		public void Remove(IPNMLModifier value)
		{
			if (list.Contains(value))
			{
				list.Remove(value);
			}
		}

		public IPNMLModifier Any(IUniform01RandomGenerator gen)
		{
			switch (list.Count)
			{
				case  0:
					return default(IPNMLModifier);
				case  1:
					return (IPNMLModifier) list[0];
				default:
					// Picks index floor(u * Count); with Count 3 and u 0.9 that is floor(2.7) = 2,
					// the last element. An empty list returns null, and a single element is
					// returned without using the generator.
					var id = System.Convert.ToInt32(System.Math.Floor(gen.NextDouble * list.Count));
					return (IPNMLModifier) list[id];
			}
		}

		public bool Contains(IPNMLModifier value)
		{
			return list.Contains(value);
		}

		public bool IsEmpty
		{
			get
			{
				return list.Count == 0;
			}
		}

		public bool IsSingleton
		{
			get
			{
				return list.Count == 1;
			}
		}

		public int Count
		{
			get
			{
				return list.Count;
			}
		}

		public void AddRange(IPNMLIModifierEnumerable items)
		{
			foreach (var item in items)
			{
				Add(item);
			}
		}

		public PNMLIModifiers Clone()
		{
			var result = new PNMLIModifiers();
			result.AddRange(this);
			return result;
		}

		public void Clear()
		{
			list.Clear();
		}

		public override IPNMLIModifierEnumerator GetEnumerator()
		{
			return new IPNMLModifierEnumeratorFromNodes(this);
		}

		private readonly System.Collections.ArrayList list = new System.Collections.ArrayList();

		/// <summary>
		/// Iterates the live list, so any Add, Remove or Clear during a foreach makes the next
		/// MoveNext throw InvalidOperationException.
		/// </summary>
		private class IPNMLModifierEnumeratorFromNodes : IPNMLIModifierEnumerator
		{
			protected readonly System.Collections.IEnumerator uEnumerator;

			public IPNMLModifierEnumeratorFromNodes(PNMLIModifiers nodes)
			{
				uEnumerator = nodes.list.GetEnumerator();
			}

			public virtual bool MoveNext()
			{
				return uEnumerator.MoveNext();
			}

			public void Reset()
			{
				uEnumerator.Reset();
			}

			public IPNMLModifier Current
			{
				get
				{
					return (IPNMLModifier) uEnumerator.Current;
				}
			}
		}
	}
}
