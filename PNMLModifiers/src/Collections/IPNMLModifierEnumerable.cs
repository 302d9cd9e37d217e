/*
 * Lazily composes modifier sequences. Only, WithAll and AndThen each take a fresh enumerator from
 * this source (and, for AndThen, from the other source) at call time. They wrap it in a filtering,
 * mapping or concatenating enumerator and return that inside a private enumerable. Nothing is read
 * until the caller drives MoveNext, so predicates and transformers run during iteration, not when
 * the chain is built. The wrapping enumerable hands back its one stored enumerator on every call,
 * so all users of a built chain share a single position.
 */
namespace PNMLModifiers.Collections
{
	public abstract class IPNMLModifierEnumerable : IPNMLIModifierEnumerable
	{
		public abstract IPNMLIModifierEnumerator GetEnumerator();

		public IPNMLModifierEnumerable Only(IPNMLModifierPredicate crit)
		{
			return new IPNMLModifierEnumerableFromEnumerator(new PNMLIModifierselector(GetEnumerator(), crit));
		}

		public IPNMLModifierEnumerable WithAll(IPNMLModifierTransformer modified)
		{
			return new IPNMLModifierEnumerableFromEnumerator(new IPNMLModifierMapper(GetEnumerator(), modified));
		}

		public IPNMLModifierEnumerable AndThen(IPNMLModifierEnumerable another)
		{
			return new IPNMLModifierEnumerableFromEnumerator(new IPNMLModifierTwoEnumerators(GetEnumerator(), another.GetEnumerator()));
		}

		/// <summary>
		/// Each GetEnumerator call returns the same stored instance, so iterating the result twice
		/// continues from where the first pass stopped unless Reset is called.
		/// </summary>
		private sealed class IPNMLModifierEnumerableFromEnumerator : IPNMLModifierEnumerable
		{
			private readonly IPNMLIModifierEnumerator _enumerator;

			public IPNMLModifierEnumerableFromEnumerator(IPNMLIModifierEnumerator enumerator)
			{
				_enumerator = enumerator;
			}

			public override IPNMLIModifierEnumerator GetEnumerator()
			{
				return _enumerator;
			}
		}

		private sealed class PNMLIModifierselector : IPNMLIModifierEnumerator
		{
			private readonly IPNMLIModifierEnumerator _enumerator;
			private readonly IPNMLModifierPredicate _crit;

			public PNMLIModifierselector(IPNMLIModifierEnumerator enumerator, IPNMLModifierPredicate crit)
			{
				_enumerator = enumerator;
				_crit = crit;
			}

			public IPNMLModifier Current
			{
				get
				{
					return _enumerator.Current;
				}
			}

			public bool MoveNext()
			{
				// Skips elements until the predicate accepts one; Current then reads that element
				// straight from the inner enumerator.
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

		private sealed class IPNMLModifierMapper : IPNMLIModifierEnumerator
		{
			private readonly IPNMLIModifierEnumerator _enumerator;
			private readonly IPNMLModifierTransformer _modified;

			public IPNMLModifierMapper(IPNMLIModifierEnumerator enumerator, IPNMLModifierTransformer modified)
			{
				_enumerator = enumerator;
				_modified = modified;
			}

			public IPNMLModifier Current
			{
				get
				{
					// The transformer runs on every read of Current, not once per element.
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

		private sealed class IPNMLModifierTwoEnumerators : IPNMLIModifierEnumerator
		{
			private readonly IPNMLIModifierEnumerator _first;
			private readonly IPNMLIModifierEnumerator _second;
			private IPNMLIModifierEnumerator _current;

			public IPNMLModifierTwoEnumerators(IPNMLIModifierEnumerator first, IPNMLIModifierEnumerator second)
			{
				_first = first;
				_second = second;
				_current = _first;
			}

			public IPNMLModifier Current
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
					// The first source is exhausted, so switch once to the second and advance it;
					// after that, a false from the second ends the sequence.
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
				_first.Reset();
				_second.Reset();
				_current = _first;
			}
		}
	}
}
