/*
 * Keeps embeddings in an ArrayList in insertion order with set semantics. Add drops null and any
 * value already present by Equals, so Remove deletes at most one entry. Clone copies references
 * into a new list through AddRange, and iteration goes through a wrapper over the list's own
 * enumerator.
 */
using PNMLUtilities;
namespace PNMLModifiers.Collections
{
	public class PNMLEmbeddings : PNMLEmbeddingEnumerable, IPNMLEmbeddingsCountable, IPNMLEmbeddings, IPNMLEmbeddingsWO
	{
		public void Add(PNMLEmbedding value)
		{
			if (value != null && !Contains(value))
			{
				list.Add(value);
			}
		}

		public void Remove(PNMLEmbedding value)
		{
			if (list.Contains(value))
			{
				list.Remove(value);
			}
		}

		public PNMLEmbedding Any(IUniform01RandomGenerator gen)
		{
			switch (list.Count)
			{
				case  0:
					return default(PNMLEmbedding);
				case  1:
					return (PNMLEmbedding) list[0];
				default:
					// The index is uniform: floor(u * Count). For example, Count 4 and u 0.6 give
					// floor(2.4) = 2.
					var id = System.Convert.ToInt32(System.Math.Floor(gen.NextDouble * list.Count));
					return (PNMLEmbedding) list[id];
			}
		}

		public bool Contains(PNMLEmbedding value)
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

		public void AddRange(IPNMLEmbeddingEnumerable items)
		{
			foreach (var item in items)
			{
				Add(item);
			}
		}

		public PNMLEmbeddings Clone()
		{
			var result = new PNMLEmbeddings();
			// This is a shallow copy: the new collection holds the same element objects, in the
			// same order.
			result.AddRange(this);
			return result;
		}

		public void Clear()
		{
			list.Clear();
		}

		public override IPNMLEmbeddingEnumerator GetEnumerator()
		{
			return new PNMLEmbeddingEnumeratorFromNodes(this);
		}

		private readonly System.Collections.ArrayList list = new System.Collections.ArrayList();

		/// <summary>
		/// Wraps the ArrayList enumerator, so adding or removing elements while iterating makes
		/// MoveNext throw InvalidOperationException.
		/// </summary>
		private class PNMLEmbeddingEnumeratorFromNodes : IPNMLEmbeddingEnumerator
		{
			protected readonly System.Collections.IEnumerator uEnumerator;

			public PNMLEmbeddingEnumeratorFromNodes(PNMLEmbeddings nodes)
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

			public PNMLEmbedding Current
			{
				get
				{
					return (PNMLEmbedding) uEnumerator.Current;
				}
			}
		}
	}
}
