using System;
using System.Drawing;
using System.Collections;

using Namespace = System.String;

namespace PNML.Collections
{
	//#######################################################################
	/// <summary>
	/// A collection of points
	/// </summary>

	public sealed class Points : IPoints, IPointEnumerable
	{
		/// <summary>
		/// Stores boxed Point values; elements are read and written as copies.
		/// </summary>
		readonly ArrayList list = new ArrayList();
		
		//-----------------------------------------------------------------------------------
		/// <value>gives access to an element by index.
		/// indices start at 1.
		/// outside the [1..<c>Count</c>] range the getter returns <c>Point.Empty</c>.
		/// outside the [1..<c>Count</c>] range the setter does nothing.
		/// </value>
		public Point this[int index]
		{
			get 
			{
				// Public indices are 1-based; slot index-1 of the list holds them.
				return (index >= 1 && index <= list.Count)? (Point)list[index-1] : Point.Empty;
			}

			set 
			{
				if(index >= 1 && index <= list.Count)
				{
					list[index-1] = value;
				}
			}
		}

		/// <summary>
		/// removes all members of the collection
		/// <postcond>
		/// <c>Count==0</c>
		/// </postcond>
		/// </summary>
		public void Clear()
		{
			list.Clear();
		}

		/// <summary>
		/// inserts a new point at given index
		/// 
		/// If index equals <c>Count</c> + 1 then ->Insert(p) is automatically called
		/// 
		/// In all other cases returns without doing anything.
		/// </summary>
		/// <param name="index">index of the new point</param>
		/// <param name="p">the new point</param>
		public void Insert(int index, Point p) 
		{
			// Count+1 is allowed and appends; any other out-of-range index is ignored.
			if(index >= 1 && index <= list.Count+1) 
			{
				list.Insert(index-1,p);
			}
		}

		/// <summary>
		/// removes a point given its index.
		/// 
		/// if <c>index</c> == <c>Count</c>, does RemoveLast.
		/// 
		/// In all other cases returns without doing anything.
		/// </summary>
		/// <param name="index">index of the point to remove</param>
		public void RemoveAt(int index)
		{
			// Out-of-range indices are ignored rather than throwing.
			if(index >= 1 && index <= list.Count) 
			{
				list.RemoveAt(index-1);
			}
		}

		/// <summary>
		/// adds a point; equivalent to <c>Insert(Count+1,p)</c>
		/// </summary>
		/// <param name="value">the point to add</param>
		/// <postcond>
		/// <c>this[Count]==p</c>
		/// </postcond>
		public void Add(Point value)
		{
			list.Add(value);
		}

		/// <summary>
		/// if present, removes the point
		/// </summary>
		/// <param name="value">the point to remove</param>
		public void Remove(Point value)
		{
			// Removes only the first equal point when duplicates exist.
			if(list.Contains(value)) 
			{
				list.Remove(value);
			}
		}

		/// <summary>
		/// reports the presence of a point in the collection
		/// </summary>
		/// <param name="value">the point to find</param>
		/// <returns><c>true</c>if present</returns>
		public bool Contains(Point value)
		{
			return list.Contains(value);
		}

		/// <summary>
		/// does this collection of points have the same points as <c>pts</c> in the same order?
		/// </summary>
		/// <param name="pts">the other collection of points</param>
		/// <returns><c>true</c>if both collections have the same points</returns>
		public bool HasSamePointsAs(Points pts) 
		{
			// Different lengths can never match, so the element loop is skipped.
			if(Count != pts.Count) 
			{
				return false;
			}

			for(int i = 1; i <= Count; i++) 
			{ 
				// Point.Equals compares X and Y by value.
				if(!this[i].Equals(pts[i]))
				{
					return false;
				}
			}

			return true;
		}

		/// <value>the number of points in the collection</value>
		public int Count
		{
			get {return list.Count;	}
		}

		/// <summary>
		/// adds an enumerable collection of points
		/// </summary>
		/// <param name="items">enumerable collection</param>
		public void AddRange(IPoints items)
		{
			foreach (Point p in items)
			{
				Add(p);
			}
		}

		/// <summary>
		/// clones the current collection
		/// </summary>
		/// <returns>a sibling of this collection</returns>
		public Points Clone()
		{
			Points pts = new Points();
			pts.AddRange(this);
			return (pts);
		}
		
		/// <summary>
		/// returns a reversed copy of this collection of points
		/// </summary>
		/// <returns>a reversed copy of this collection of points</returns>
		public Points Reversed()
		{
			Points pts = new Points();
			for(int j = Count; j >= 1; j--)
			{
				pts.Add(this[j]);
			}
			return (pts);
		}

		//.......................................................................
		/// <summary>
		/// translates all points with the give offset
		/// </summary>
		/// <param name="x">offset value</param>
		/// <param name="y">offset value</param>
		public void Offset(int x, int y)
		{			
			// Point is a struct: the unboxed copy is offset, then written back, otherwise the list
			// would keep the old value.
			for(int i=0; i <= list.Count-1; i++)
			{
				Point np = (Point)list[i];
				np.Offset(x,y);
				list[i] = np;
			}
		}

		/// <summary>
		/// gets an enumerator for all the elements in this PointList
		/// </summary>
		/// <returns>an enumerator over the list's elements</returns>
		public IPointEnumerator GetEnumerator()
		{
			return new PointEnumerator(list.GetEnumerator());
		}

		//#######################################################################
		/// <summary>
		/// An enumerator of a set of points
		/// </summary>
		private class PointEnumerator : IPointEnumerator 
		{
			protected readonly IEnumerator uEnumerator = null;
		
			public PointEnumerator( IEnumerator uEnumerator )
			{
				this.uEnumerator = uEnumerator;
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
			public System.Drawing.Point Current
			{
				// Unboxes each stored Point, so Current is a copy.
				get { return (System.Drawing.Point)uEnumerator.Current; }
			}
		} //class PointEnumerator
	} //class Points
	//=========================================================================
} //namespace PNML.Collections
