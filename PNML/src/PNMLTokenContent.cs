using System;
using System.Collections;

using PNMLUtilities;
namespace PNML
{
	// no need to make this an IDeletable as this type is used
	// inside PNMLBags only, and bags have their own lifetimes
	// and corresponding operations in the manual

	public sealed class PNMLTokenContent : System.IComparable
	{
		private readonly PNMLCase _case;
		private object _value;

		public PNMLCase tokenCase { get {return _case; } }
		
		// this is only provided for sake of bags with anonymous tokens
		public PNMLTokenContent(){}

		public PNMLTokenContent(PNMLCase c)
		{ 	
			_case = c;
		}

		public PNMLTokenContent(PNMLCase c, object value) 
		{ 
			_case = c;
			_value = value;
		}

		/// <summary>
		/// Orders only by case, with tokens without a case placed after cased ones; the value is
		/// ignored. A non-token argument always compares as less.
		/// </summary>
		public int CompareTo(object obj)
		{
			if (! (obj is PNMLTokenContent))
				return -1;
			
			PNMLTokenContent other = (PNMLTokenContent) obj;

			if(other.tokenCase == null)
				if(tokenCase == null)
					return 0;
				else
					return -1;
			if(tokenCase == null)
				return 1;

			return this.tokenCase.CompareTo(other.tokenCase);
		}
	}

  public class PNMLTokenComparer : IComparer
  {
		#region IComparer
		/// <summary>
		/// Unlike CompareTo, tokens without a case sort first, and two of them give -1, not 0.
		/// </summary>
		public int Compare(object x, object y)
		{
			var p = (PNMLTokenContent)x;	
			var q = (PNMLTokenContent)y;	
			if(p.tokenCase == null)
				return -1;
			if(q.tokenCase == null)
				return 1;
			return p.tokenCase.CompareTo(q.tokenCase);
		}
		#endregion
	}
}
