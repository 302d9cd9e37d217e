using System;
using System.Collections;

using Namespace = System.String;

namespace PNML
{
	//#######################################################################
	/// <summary>
	/// Map from something to double with default values
	/// </summary>

	public class Map2Double : IMap2Double
	{
		/// <summary>
		/// Only non-default values are stored; a missing key means the default.
		/// </summary>
		private readonly Hashtable _hash = new Hashtable();
		/// <summary>
		/// Readonly because entries equal to it have already been dropped from the map.
		/// </summary>
		private readonly double _defaultValue;

		/// <summary>
		/// Constructor
		///
		/// default value not changeable since some handling might have been done on
		/// values different from the default
		/// </summary>
		/// <param name="defaultValue">default value</param>
		public Map2Double(double defaultValue)
		{
			_defaultValue = defaultValue;
		}

		//-----------------------------------------------------------------------

		public static double AddDouble(double x, double y)
		{
			return (x + y);
		}

		public static double SubtractDouble(double x, double y)
		{
			return (x - y);
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// gives the objects holding a non-default value
		/// </summary>
		public System.Collections.IEnumerable Domain
		{
			get 
			{
				ArrayList coll = new ArrayList();
				// Keys are copied into a new list, so callers may change the map while walking
				// Domain.
				foreach(object e in _hash.Keys)
				{
					coll.Add(e);
				}
				return coll;
			}
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// gives the default value
		/// </summary>
		public double DefaultValue
		{ 
			get { return _defaultValue; }
		}

		//-----------------------------------------------------------------------
		/// <value>
		/// gets or sets the value associated with a given object in the domain
		/// Outside the domain, the default value is returned.
		/// Attempting to set a weight to the default value removes
		/// the entry from the internal map.
		/// </value>
		public double this[ object orig ]
		{ 
			get 
			{
				// Keys outside the domain read as the default instead of throwing.
				return _hash.ContainsKey(orig)? (double)_hash[orig] : _defaultValue;
			}

			set 
			{
				// Exact double comparison; storing the default removes the key, so Domain holds
				// only non-default values.
				if(value != DefaultValue) 
				{
					if(_hash.ContainsKey(orig)) 
					{
						_hash[orig] = value;
						return;
					}
					_hash.Add(orig, value);
					return;
				}
				else if(_hash.ContainsKey(orig))
				{
					_hash.Remove(orig);
				}
			}
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// creates a virgin clone
		/// </summary>
		/// <returns>identical replica.</returns>
		public IMap2Double Clone
		{
			get
			{
				Map2Double clone = new Map2Double(DefaultValue);
				foreach(Object d in Domain) 
				{
					if(this[d] != DefaultValue)
					{
						clone[d] = this[d];
					}
				}
				return clone;
			}
		}

		//-----------------------------------------------------------------------
		/// <summary>
		/// element-wise operation on maps.
		/// </summary>
		/// <param name="op">operation to apply element-wise</param>
		/// <param name="map">other map whith which the binary operation is to be done</param>
		/// <returns>new map</returns>
		public IMap2Double ElementWise(DoubleOperationDelegate op, IMap2Double map)
		{
			// The result's default is op applied to both defaults, e.g. with defaults 1 and 2
			// under AddDouble it is 3.
			Map2Double res = new Map2Double(op(_defaultValue,map.DefaultValue));

			foreach(Object t in Domain)
			{
				res[t] = op(this[t],map[t]);
			}

			foreach(Object d in map.Domain)
			{
				// Keys already in this map were handled by the first loop; this picks up the keys
				// only the other map holds.
				if(this[d] == DefaultValue)
				{
					res[d] = op(this[d],map[d]);
				}
			}

			return res;
		}	
	} // class Map2Double
	//=========================================================================
} // namespace PNML
