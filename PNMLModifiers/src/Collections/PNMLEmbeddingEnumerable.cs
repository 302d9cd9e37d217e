/*
 * Builds lazy views over embedding sequences: Only filters, WithAll maps and AndThen concatenates.
 * Each works by wrapping enumerators obtained at call time in a private enumerable. Elements are
 * pulled only as MoveNext is called, so the predicate or transformer runs during iteration. That
 * enumerable returns its single stored enumerator on each GetEnumerator call, so all consumers of
 * one built view share and advance the same position.
 */
namespace PNMLModifiers.Collections
{
	public abstract class PNMLEmbeddingEnumerable : IPNMLEmbeddingEnumerable
	{
		public abstract IPNMLEmbeddingEnumerator GetEnumerator();

		public PNMLEmbeddingEnumerable Only(PNMLEmbeddingPredicate crit)
		{
			return new PNMLEmbeddingEnumerableFromEnumerator(new PNMLEmbeddingSelector(GetEnumerator(), crit));
		}

		public PNMLEmbeddingEnumerable WithAll(PNMLEmbeddingTransformer modified)
		{
			return new PNMLEmbeddingEnumerableFromEnumerator(new PNMLEmbeddingMapper(GetEnumerator(), modified));
		}

		public PNMLEmbeddingEnumerable AndThen(PNMLEmbeddingEnumerable another)
		{
			// Both enumerators are taken now; the second source is read only after the first one
			// reports no more elements.
			return new PNMLEmbeddingEnumerableFromEnumerator(new PNMLEmbeddingTwoEnumerators(GetEnumerator(), another.GetEnumerator()));
		}

		private sealed class PNMLEmbeddingEnumerableFromEnumerator : PNMLEmbeddingEnumerable
		{
			private readonly IPNMLEmbeddingEnumerator _enumerator;

			public PNMLEmbeddingEnumerableFromEnumerator(IPNMLEmbeddingEnumerator enumerator)
			{
				_enumerator = enumerator;
			}

			/// <summary>
			/// Hands out the same instance every time, so the view keeps its position between
			/// foreach loops unless Reset is called.
			/// </summary>
			public override IPNMLEmbeddingEnumerator GetEnumerator()
			{
				return _enumerator;
			}
		}

		private sealed class PNMLEmbeddingSelector : IPNMLEmbeddingEnumerator
		{
			private readonly IPNMLEmbeddingEnumerator _enumerator;
			private readonly PNMLEmbeddingPredicate _crit;

			public PNMLEmbeddingSelector(IPNMLEmbeddingEnumerator enumerator, PNMLEmbeddingPredicate crit)
			{
				_enumerator = enumerator;
				_crit = crit;
			}

			public PNMLEmbedding Current
			{
				get
				{
					return _enumerator.Current;
				}
			}

			public bool MoveNext()
			{
				// A rejected element is consumed and not revisited; the loop returns true at the
				// first accepted element and false when the inner sequence ends.
				while (_enumerator.MoveNext())
				{
					if (_crit(Current))
					{
						return true;
					}
				}
				return false;
			}

			public void Reset()
			{
				_enumerator.Reset();
			}
		}

		private sealed class PNMLEmbeddingMapper : IPNMLEmbeddingEnumerator
		{
			private readonly IPNMLEmbeddingEnumerator _enumerator;
			private readonly PNMLEmbeddingTransformer _modified;

			public PNMLEmbeddingMapper(IPNMLEmbeddingEnumerator enumerator, PNMLEmbeddingTransformer modified)
			{
				_enumerator = enumerator;
				_modified = modified;
			}

			public PNMLEmbedding Current
			{
				get
				{
					// Applies the transformer on each Current access, so reading Current twice
					// calls it twice.
					return _modified(_enumerator.Current);
				}
			}

			public bool MoveNext()
			{
				return _enumerator.MoveNext();
			}

			public void Reset()
			{
				_enumerator.Reset();
			}
		}

		private sealed class PNMLEmbeddingTwoEnumerators : IPNMLEmbeddingEnumerator
		{
			private readonly IPNMLEmbeddingEnumerator _first;
			private readonly IPNMLEmbeddingEnumerator _second;
			private IPNMLEmbeddingEnumerator _current;

			public PNMLEmbeddingTwoEnumerators(IPNMLEmbeddingEnumerator first, IPNMLEmbeddingEnumerator second)
			{
				_first = first;
				_second = second;
				_current = _first;
			}

			public PNMLEmbedding Current
			{
				get
				{
					return _current.Current;
				}
			}

			public bool MoveNext()
			{
				if (_current.MoveNext())
				{
					return true;
				}
				else if (_current == _first)
				{
					_current = _second;
					return _current.MoveNext();
				}
				else
				{
					return false;
				}
			}

			public void Reset()
			{
				// Restores both inner sequences and points back at the first, so iteration
				// restarts from the first source's beginning, as far as the inner Reset
				// implementations allow.
				_first.Reset();
				_second.Reset();
				_current = _first;
			}
		}
	}
}
