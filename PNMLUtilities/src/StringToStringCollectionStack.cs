/*
 * Keeps a last-in, first-out stack of StringToStringCollection objects over an untyped Stack,
 * whose Pop and Peek return null on an empty stack instead of throwing.
 */
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;

namespace PNMLUtilities
{
	#region StringToStringCollectionStack

	public class StringToStringCollectionStack
	{

		/// <summary>
		/// Only Push adds items, so every entry is a StringToStringCollection or null, and the
		/// casts in Pop and Peek cannot fail.
		/// </summary>
		private readonly System.Collections.Stack _items =
			new System.Collections.Stack();


		#region Methods

		public void Push( StringToStringCollection element )
		{
			_items.Push( element );
		}

		public StringToStringCollection Pop()
		{
			// Checking Count first avoids the InvalidOperationException that Stack.Pop throws when
			// empty.
			if ( Count > 0 )
				return (StringToStringCollection)_items.Pop();
			else
				return null;
		}

		public StringToStringCollection Peek()
		{
			if ( Count > 0 )
				return (StringToStringCollection)_items.Peek();
			else
				return null;
		}

		#endregion

		#region Properties

		public int Count
		{
			get { return _items.Count; }
		}

		public bool IsEmpty
		{
			get { return Count == 0; }
		}

		#endregion


		#region Implementation

		public void Clear()
		{
			_items.Clear();
		}

		#endregion

	}


	#endregion

}
