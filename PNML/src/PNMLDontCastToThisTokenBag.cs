/*
 * Abstract base for token bags: subclasses supply storage and the primitive operations, and
 * AddBag, RemoveAny and RemoveOne are built here from Add, Any, One and RemoveIfPresent.
 */
using PNMLUtilities;

namespace PNML
{
	public abstract class PNMLDontCastToThisTokenBag : IPNMLTokenBag
	{
		#region Abstract operations
		public abstract  PNMLTokenContent Any(IUniform01RandomGenerator gen);
		public abstract IPNMLTokenBag Clone();
		public abstract int Count
		{
			get;
		}
		public abstract bool IsEmpty { get; }
		public abstract PNMLTokenContent One();

		public abstract IPNMLTokenBagRO Cased(PNMLCase tokenCase);
		public abstract PNMLTokenContent SomeTokenWithCase(PNMLCase tokenCase);

		public abstract void Add(PNMLTokenContent token);
		
		public abstract void Clear();
		public abstract void ClearCased();

		public void AddBag(IPNMLTokenBag b)
		{
			foreach(PNMLTokenContent token in b)
				Add(token);
		}
		
		public abstract PNMLTokenContent RemoveAnyWithCase(PNMLCase tokenCase, IUniform01RandomGenerator gen);
		/// <summary>
		/// Picks a token with Any and removes that same token; returns null without removing
		/// anything when Any gives null.
		/// </summary>
		public PNMLTokenContent RemoveAny(IUniform01RandomGenerator gen)
		{
			PNMLTokenContent res = Any(gen);
			if(res == null) return res;
			RemoveIfPresent(res);
			return res;
		}
		/// <summary>
		/// The removal calls One a second time, so it relies on One returning the same token while
		/// the bag is unchanged.
		/// </summary>
		public PNMLTokenContent RemoveOne()
		{
			PNMLTokenContent res = One();
			if(res == null) return res;
			RemoveIfPresent(One());
			return res;
		}

		public abstract void RemoveBag(IPNMLTokenBag b);
		public abstract bool RemoveIfPresent(PNMLTokenContent token);
      
		public abstract IPNMLTokenEnumerator GetEnumerator();
		public abstract PNMLTokenContent Merged(IUniform01RandomGenerator gen);

		#endregion
	}
}
