using System;
using System.Diagnostics;
using System.Collections;
using PNMLUtilities;

namespace PNML
{

	/// <summary>
	/// A uniformly cased token bag is a bag with tokens of the same case.
	/// </summary>


	public class PNMLUniformlyCasedTokenBag : PNMLDontCastToThisTokenBag
	{
		/// <summary>
		/// Holds only tokens whose case matches _case; Add silently drops any token of another
		/// case.
		/// </summary>
		readonly ArrayList _tokens = new ArrayList();
		/// <summary>
		/// Set from the first token added to an empty bag and never reset by Clear, so the next
		/// first Add redefines it; null means uncased.
		/// </summary>
		PNMLCase _case;

		//#######################################################################
		// FACTORIES

		/// <summary>
		/// default constructor
		/// </summary>
		public PNMLUniformlyCasedTokenBag() {}

		//#######################################################################
		// PROPERTIES

		//-----------------------------------------------------------------------
		/// <summary>gets the number of tokens in the bag</summary>
		/// <value>a non-negative integer</value>
		public override int Count
		{
			get { return _tokens.Count; }
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// gets a Boolean value saying whether the bag is empty.
		/// if true the <c>Count</c> value will be zero.
		/// </summary>
		public override bool IsEmpty
		{
			get { return _tokens.Count == 0; }
		}

		PNMLTokenContent item(int index)
		{
			// Out-of-range indices yield null rather than throwing.
			return (index >= 0 && index < _tokens.Count)? (PNMLTokenContent)_tokens[index] : null;
		}

		//#######################################################################
		// METHODS

		/// <summary>
		/// clears all tokens from the bag
		/// </summary>
		public override void Clear()
		{
			_tokens.Clear();
		}

		/// <summary>
		/// gets the sub-multi-set with all tokens with the given case.
		/// If the parameter is null, all uncased tokens are returned.
		/// </summary>
		/// <param name="tokenCase">token case</param>
		/// <returns>the sub-bag with given case (possibly empty)</returns>
		public override IPNMLTokenBagRO Cased(PNMLCase tokenCase)
		{
			// Reference comparison of cases; an equal but distinct case object gets an empty bag
			// here, unlike Add, which uses CompareTo.
			if (tokenCase == _case)
			{
				return this;
			}
			else
			{
				return new PNMLUniformlyCasedTokenBag();
			}
		}

		/// <summary>
		/// removes the support for the tokens with non-null case
		/// and keeps the uncased tokens.
		/// This implies no or exactly one case remain(s) after execution.
		/// </summary>
		public override void ClearCased()
		{
			// Walks backwards so RemoveAt does not shift indices still to be visited.
			for (int i = _tokens.Count - 1; i >=0; i--) 
			{
				PNMLTokenContent t = item(i);
				if (t.tokenCase != null)
				{
					_tokens.RemoveAt(i);
				}
			}
		}
		
		/// <summary>
		/// adds a token once
		///
		/// Only tokens with same case as already existing can be added.
		/// </summary>
		/// <param name="token">token to add</param>
		public override void Add(PNMLTokenContent token)
		{
			// The first token fixes the bag's case, whatever it is.
			if(IsEmpty) 
			{
				_case = token.tokenCase;
				_tokens.Add(token);
				return;
			}

			// An uncased bag refuses cased tokens.
			if(_case == null && token.tokenCase != null)
			{
				return;
			}

			// A cased bag accepts only tokens whose case compares equal; with a null token case
			// the result depends on PNMLCase.CompareTo.
			if(_case != null && _case.CompareTo(token.tokenCase)!=0)
			{
				return;
			}

			_tokens.Add(token);
			return;
		}

		/// <summary>
		/// removes a token if present.
		/// 
		/// removes the the first occurrence of the first token "equal" to the parameter
		/// given the relation "CompareTo" defined for tokens in all cases.
		/// </summary>
		/// <param name="token2lose">token to delete</param>
		/// <returns><c>true</c> if present and removed</returns>
		public override bool RemoveIfPresent(PNMLTokenContent token2lose)
		{
			// Only a debug check; in release builds an empty bag just returns false.
			Debug.Assert(!IsEmpty, "empty multiset");

			foreach(PNMLTokenContent t in this)
			{
				if(t.CompareTo(token2lose) == 0)
				{
					// Returns straight after the removal, so the list is never enumerated after it
					// changes.
					_tokens.Remove(t);
					return true;
				}
			}

			return false;
		}

		/// <summary>
		/// removes the elements in a bag. 
		/// 
		/// Performs successive <c>RemoveIfPresent</c> operations.
		/// </summary>
		/// <param name="b">bag of token to remove</param>
		public override void RemoveBag(IPNMLTokenBag b) 
		{ 
			// If b is this bag, it is modified while being enumerated.
			foreach(PNMLTokenContent t in b)
			{
				RemoveIfPresent(t);
			}
		}

		/// <summary>
		/// clones the bag
		/// </summary>
		/// <returns>a sibling of <c>this</c></returns>
		public override IPNMLTokenBag Clone()
		{
			IPNMLTokenBag clone = new PNMLUniformlyCasedTokenBag();
			// AddBag goes through Add, so the clone takes its case from the first copied token.
			clone.AddBag(this);
			return clone;
		}

		/// <summary>
		/// returns the first token, <c>null</c> if the bag is empty
		/// </summary>
		/// <returns>the first element</returns>
		public override PNMLTokenContent One()
		{
			foreach(PNMLTokenContent tok in this) 
			{
				return tok;
			}
		
			return null;
		}

		/// <summary>
		/// returns a random token
		/// </summary>
		/// <param name="gen">uniform random number generator</param>
		/// <returns>a random element, <c>null</c> if none is found</returns>
		public override PNMLTokenContent Any(IUniform01RandomGenerator gen)
		{
			if(IsEmpty) return null;
			// Index is floor(r*Count); with r in [0,1) it is 0 to Count-1, so every
			// token can be picked.
			int i = Convert.ToInt32(Math.Floor(gen.NextDouble*_tokens.Count));
			return (PNMLTokenContent)_tokens[i];
		}

		/// <summary>
		/// returns a token with a given case.
		/// </summary>
		/// <param name="tokenCase">case to search for</param>
		/// <returns>a random element, <c>null</c> if none is found</returns>
		public override PNMLTokenContent SomeTokenWithCase(PNMLCase tokenCase)
		{
			Debug.Assert(null == tokenCase || tokenCase.OfTypeID(PNMLCase.Type), "tokenCase of type " + PNMLCase.Type);
			// An uncased bag answers only a null case request.
			if(_case == null)
			{
				return tokenCase == null? One() : null;
			}

			// CompareTo is called with the requested case, which may be null.
			return (_case.CompareTo(tokenCase) == 0)? One() : null;
		}

		/// <summary>
		/// removes a random token with a given case.
		/// </summary>
		/// <param name="tokenCase">case to search for</param>
		/// <param name="gen">uniform random number generator</param>
		/// <returns>a random element, <c>null</c> if none is found</returns>
		public override PNMLTokenContent RemoveAnyWithCase(PNMLCase tokenCase, IUniform01RandomGenerator gen)
		{
			Debug.Assert(null == tokenCase || tokenCase.OfTypeID(PNMLCase.Type), 
				"tokenCase of type " + PNMLCase.Type);
			if(_case == null)
			{
				// RemoveAny comes from the base class; removal goes through it only when the cases
				// match.
				return tokenCase == null? RemoveAny(gen) : null;
			}

			return (_case.CompareTo(tokenCase) == 0)? RemoveAny(gen) : null;
		}

		/// <summary>
		/// returns a random token that is 
		/// not restricted as to what it can be merged with.
		/// </summary>
		/// <param name="gen">uniform random number generator</param>
		/// <returns>a random element, <c>null</c> if none is found</returns>
		public override PNMLTokenContent Merged(IUniform01RandomGenerator gen)
		{
			// Tokens here carry no merge restriction, so any token qualifies.
			return Any(gen);
		}

		/// <summary>
		/// gets an enumerator for all the elements in this bag
		/// </summary>
		/// <returns>an enumerator over the bag's elements</returns>
		public override IPNMLTokenEnumerator GetEnumerator()
		{ 
			return new PNMLTokenEnumeratorFromUniformlyCasedBag(this);
		}

		//#######################################################################
		// AUXILIARY CLASSES

		class PNMLTokenEnumeratorFromUniformlyCasedBag : IPNMLTokenEnumerator
		{
			readonly protected IEnumerator uEnumerator = null;
		
			public PNMLTokenEnumeratorFromUniformlyCasedBag(PNMLUniformlyCasedTokenBag tb)
			{
				// Wraps the live list enumerator, so changing the bag during enumeration
				// invalidates it.
				uEnumerator = tb._tokens.GetEnumerator();
			}

			/// <summary>
			/// moves the iterator to the next element, if any
			/// </summary>
			/// <returns><c>false</c> no element can be moved to</returns>
			public virtual bool MoveNext()
			{
				return uEnumerator.MoveNext();
			}

			/// <summary>
			/// resets the iterator to its initial value
			/// usually moves it before the first element
			/// </summary>
			public void Reset()
			{
				uEnumerator.Reset();
			}

			/// <summary>
			/// gets the element under the iterator
			/// </summary>
			public PNMLTokenContent Current
			{
				get { return (PNMLTokenContent)uEnumerator.Current; }
			}
		}
	} // class PNMLUniformlyCasedTokenBag
	//=========================================================================
} // namespace PNML
