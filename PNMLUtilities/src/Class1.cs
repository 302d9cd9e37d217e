using System;
using System.Collections;
using System.IO;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.Reflection;
using System.Diagnostics;
using System.Collections.Specialized;
using System.Diagnostics.CodeAnalysis;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace PNMLUtilities
{
	/// <summary>
	/// This was added because CA1019 says that a constructor
	/// should not be visible to interoperability.  Sneaky!
	/// </summary>
	public delegate void Command(string name);



	#region Definable and Observable Value Types


	/// <summary>
	/// A value that might be defined or not.  This promises that
	/// as part of the promise that it can produce a value, it also
	/// knows if it can (or cannot).
	/// </summary>
	public interface IDoubleDefinable
	{
		/// <summary>
		/// Is the value defined or is it in a null state.
		/// If you set this to true and it wasn't already
		/// defined, then it will automatically have the
		/// default value.
		/// </summary>
		bool IsDefined { get; set; }
		/// <summary>
		/// Obtain or change the measurement's value.
		/// Changing the value automatically assumes that
		/// if it weren't already defined, that it is now.
		/// </summary>
		double Value	{ get; set; }
	}

	/// <summary>
	/// An observable value.  When the value changes, it
	///   tells the 'observers' so that they can make
	///   whatever changes they need to.
	/// </summary>
	public interface IDoubleObservable : IDoubleDefinable
	{
		/// <summary>
		/// Add a function to be called when this observable
		/// changes.
		/// </summary>
		/// <param name="obs">The function.</param>
		void AddObserver(ObserverDelegate obs);
		/// <summary>
		/// Create a copy of this object.
		///  <remarks>The copy should be independent in all properties
		///  except for 'reference' sharing the value (if it is an object).</remarks>
		/// </summary>
		IDoubleObservable Clone();
	}


	/// <summary>
	/// A simple base for value types that may have defined or not defined values.
	/// </summary>
	public abstract class DoubleDefinable : IDoubleDefinable
	{
		#region IDoubleDefinable Members

		/// <summary>
		/// Whether the value is defined (or null).  Setting it here
		///  to true when it was already true makes no difference...
		///   it does not change the value.
		/// </summary>
		public abstract bool IsDefined { get; set; }

		/// <summary>
		/// The numerical value.  Setting this value automatically sets it
		///  to defined.
		/// </summary>
		public abstract double Value { get; set; }


		#endregion
	}

	/// <summary>
	/// Implements a basic definable double type.
	/// </summary>
	public class SimpleDoubleDefinable : DoubleDefinable
	{
		private double _value;
		/// <summary>
		/// Not written by the constructor alone. IsDefined copies it into _value on every real
		/// change of definedness, in either direction.
		/// </summary>
		private readonly double _default; // when you set isDefined from false to true, the value is reset to here
		private bool _isDefined;
		/// <summary>
		/// Construct a <see cref="SimpleDoubleDefinable"/>, specifying also what value (and definedness)
		///  it should have when it is reset.
		/// </summary>
		/// <param name="defaultValue">The value to use when it isn't defined.</param>
		public SimpleDoubleDefinable(double defaultValue)
		{
			_default = defaultValue;
			_value = defaultValue;
			_isDefined = false;
		}

		/// <summary>
		/// <see cref="IDoubleDefinable"/>
		/// </summary>
		public override bool IsDefined
		{
			get {return _isDefined;}
			set {
				    // Assigning the current definedness again is a no-op, so a defined value is
				    // not reset to the default just by re-declaring it defined.
				    if (_isDefined == value) return;
					_isDefined = value;
					_value = _default;
			}
		}

		/// <summary>
		/// <see cref="IDoubleDefinable"/>
		/// </summary>
		public override double Value
		{
			get {return _value;}
			set {
					// Assigning a value always marks it defined, whatever the earlier state.
					_isDefined = true;
					_value = value;
				}
		}
	}

	/// <summary>
	/// Implements a basic definable and observable type.
	/// </summary>
	public class DoubleObservable : SimpleDoubleDefinable, IDoubleObservable
	{
		Observatory _observers = new Observatory();
		/// <summary>
		/// Construct a <see cref="DoubleObservable"/>, specifying also what value (and definedness)
		/// it should have when it is reset.
		/// </summary>
		/// <param name="defaultValue">The value to use when it isn't defined.</param>
		public DoubleObservable(double defaultValue) : base(defaultValue) {}

		#region IDoubleObservable Members

		/// <summary>
		/// Add an observer to the 'IsDefined' and 'Value' properties.
		/// </summary>
		/// <param name="obs">The function to be notified of state changes.</param>
		public void AddObserver(ObserverDelegate obs)
		{
			_observers.OnChange(obs);
		}

		/// <summary>
		/// <see cref="IDoubleDefinable"/>
		/// </summary>
		public override bool IsDefined
		{
			get {return base.IsDefined;}
			set {  if (base.IsDefined == value)
					return;
				else
				{
					base.IsDefined = value;
					_observers.Notify();
				}
			}
		}

		/// <summary>
		/// <see cref="IDoubleDefinable"/>
		/// </summary>
		public override double Value
		{
			get {return base.Value;}
			set {
				// An equal value on an already defined instance sends no notification. An
				// undefined instance is notified even when the new value equals the default.
				if (base.IsDefined && base.Value == value)
					return;
				else
				{
					// base.Value marks the instance defined before the check below runs.
					base.Value = value;
					if (!base.IsDefined)
					{
						base.IsDefined = true; // conditionally sends messages already
					}
					else
					{
						_observers.Notify();
					}
				}
			}
		}




		/// <summary>
		/// Create a deep copy of this object.
		/// </summary>
		public IDoubleObservable Clone()
		{
			// The copy is built with the current value as its default. Turning it defined in the
			// next line therefore resets it to that same value rather than to the original
			// default.
			DoubleObservable rval = new DoubleObservable(Value);
			rval.IsDefined = IsDefined;
			// The copy starts with the same observers as the source. Observers added afterwards to
			// either instance are not shared.
			rval._observers = _observers.Clone();
			return (rval);
		}



		#endregion
	}

	#endregion

	#region Integer counterparts
	#region interfaces
	/// <summary>
	/// An Integer value that might be defined or not.  This promises that
	/// as part of the promise that it can produce a value, it also
	/// knows if it can (or cannot).
	/// </summary>
	public interface IIntegerDefinable
	{
		/// <summary>
		/// Is the value defined or is it in a null state.
		///  If you set this to true and it wasn't already
		/// defined, then it will automatically have the
		/// default value.
		/// </summary>
		bool IsDefined { get; set; }
		/// <summary>
		/// Obtain or change the integer's value.  Changing
		/// the value also assumes that it is defined. 
		/// </summary>
		int Value { get; set; }
	}
	/// <summary>
	/// An observable integer.  When the value changes, it
	///   tells the 'observers' so that they can make
	///   whatever changes they need to.
	/// </summary>
	public interface IIntegerObservable : IIntegerDefinable
	{
		/// <summary>
		/// Add a function to be called when this observable
		/// changes (in 'Definedness' or Value).
		/// </summary>
		/// <param name="obs">The function.</param>
		void AddObserver(ObserverDelegate obs);
		/// <summary>
		/// Create a copy of this object.
		///  <remarks>The copy should be independent in all properties
		///  except for 'reference' sharing the value (if it is an object).</remarks>
		/// </summary>
		IIntegerObservable Clone();
	}
	#endregion
	#region abstract implementations
	/// <summary>
	/// A simple base for value types that may have defined or not defined values.
	/// </summary>
	public abstract class IntegerDefinable : IIntegerDefinable
	{
		#region IIntegerDefinable Members
		/// <summary>
		/// Whether the value is defined (or null).  Simply
		/// declaring this (ie. setting it to itself) to 'true'
		/// when it was never 'set' is insufficient to set a proper
		/// value.  (This property knows that the value wasn't
		/// properly set; at best it can just have a funny
		/// value.)  To change the value you need to change it
		/// to a new value.  When this property is set to
		/// (the first) 'true', it changes to a known defined
		/// state (ie., where the value was the same before and
		/// after defining).
		/// </summary>
		public abstract bool IsDefined { get; set; }
		/// <summary>
		/// The numerical value.  Setting this value automatically sets it
		///  to defined.
		/// </summary>
		public abstract int Value { get; set; }
		#endregion
	}
	#endregion
	#region concrete implementations
	/// <summary>
	/// Implements a basic definable integer type.
	/// </summary>
	public class SimpleIntegerDefinable : IntegerDefinable
	{
		private int _value;
		private readonly int _default; // when you set isDefined from false to true, the value is reset to here
		private bool _isDefined;
		/// <summary>
		/// Construct a <see cref="SimpleIntegerDefinable"/>, specifying also what value (and definedness)
		///  it should have when it is reset.
		/// </summary>
		/// <param name="defaultValue">The value to use when it isn't defined.</param>
		public SimpleIntegerDefinable(int defaultValue)
		{
			_default = defaultValue;
			_value = defaultValue;
			_isDefined = false;
		}

		/// <summary>
		/// <see cref="IDoubleDefinable"/>
		/// </summary>
		public override bool IsDefined
		{
			get {return _isDefined;}
			set {
				    // Same rule as the double version: only a real change of definedness resets
				    // _value to _default.
				    if (_isDefined == value) return;
					_isDefined = value;
					_value = _default;
			}
		}



		/// <summary>
		/// <see cref="IDoubleDefinable"/>
		/// </summary>
		public override int Value
		{
			get {return _value;}
			set {
					_isDefined = true;
					_value = value;
				}
		}

	}
	/// <summary>
	/// Implements a basic definable and observable integer type.
	/// </summary>
	public class IntegerObservable : SimpleIntegerDefinable, IIntegerObservable
	{
		Observatory _observers = new Observatory();
		/// <summary>
		/// Construct a <see cref="IntegerObservable"/>, specifying also what value (and definedness)
		/// it should have when it is reset.
		/// </summary>
		/// <param name="defaultValue">The value to use when it isn't defined.</param>
		public IntegerObservable(int defaultValue) : base(defaultValue) {}

		#region IIntegerObservable Members

		/// <summary>
		/// <see cref="IIntegerObservable"/>
		/// </summary>
		public void AddObserver(ObserverDelegate obs)
		{
			_observers.OnChange(obs);
		}
		/// <summary>
		/// <see cref="IIntegerObservable"/>
		/// </summary>
		public override bool IsDefined
		{
			get {return base.IsDefined;}
			set {  if (base.IsDefined == value)
					   return;
				   base.IsDefined = value;
				   _observers.Notify();
			}
		}
		/// <summary>
		/// <see cref="IIntegerObservable"/>
		/// </summary>
		public override int Value
		{
			get {return base.Value;}
			set {
					// Equal values on a defined instance are dropped, so observers hear only real
					// changes.
					if (base.IsDefined && base.Value == value)
						return;
					else
					{
						base.Value = value;
						if (!base.IsDefined)
						{
							base.IsDefined = true; // conditionally send messages already
						}
						else
						{
							_observers.Notify();
						}
					}
				}
		}




		/// <summary>
		/// Create a deep copy of this object.
		/// </summary>
		public IIntegerObservable Clone()
		{
			// Clone passes the current value as the copy's default, so setting IsDefined below
			// keeps that value.
			IntegerObservable rval = new IntegerObservable(Value);
			rval.IsDefined = IsDefined;
			rval._observers = _observers.Clone();
			return (rval);
		}



		#endregion
	#endregion
	}
	#endregion

	#region Boolean counterparts

	/// <summary>
	/// A simple base for value types that may have defined or not defined values.
	/// </summary>
	public abstract class BooleanDefinable
	{
		/// <summary>
		/// Whether the value is defined (or null).
		/// </summary>
		public abstract bool IsDefined { get; set; }
		/// <summary>
		/// The value of the boolean.
		/// </summary>
		public abstract bool Value	{ get; set; }
	}

	/// <summary>
	/// Implements a basic definable boolean type.
	/// </summary>
	public class SimpleBooleanDefinable : BooleanDefinable
	{
		private bool _value;
		private readonly bool _default;
		private bool _isDefined;
		/// <summary>
		/// Construct a <see cref="SimpleBooleanDefinable"/>, specifying also what value the value should have
		///  when it is reset.
		/// </summary>
		/// <param name="defaultValue">The value to use when it isn't defined.</param>
		public SimpleBooleanDefinable(bool defaultValue)
		{
			_default = defaultValue;
			_value = defaultValue;
			_isDefined = false;	
		}

		/// <summary>
		/// <see cref="BooleanDefinable"/>
		/// </summary>
		public override bool IsDefined
		{
			get {return _isDefined;}
			set {
				// Flipping definedness either way puts the value back to the constructor's
				// default.
				if (_isDefined == value) return;
					_isDefined = value;
				    _value = _default;
			}
		}

		/// <summary>
		/// The value of the boolean.
		/// </summary>
		public override bool Value
		{
			get {return _value;}
			set {
					_isDefined = true;
					_value = value;
				}
		}

	}

	/// <summary>
	/// Implements a basic definable and observable boolean type.
	/// </summary>
	public class BooleanObservable : SimpleBooleanDefinable
	{
		Observatory _observers = new Observatory();
		/// <summary>
		/// Construct a <see cref="BooleanObservable"/>, specifying also what value (and definedness)
		/// it should have when it is reset.
		/// </summary>
		/// <param name="defaultValue">The value to use when it isn't defined.</param>
		public BooleanObservable(bool defaultValue) : base(defaultValue) {}

		/// <summary>
		/// Add an observer to the 'IsDefined' and 'Value' properties.
		/// </summary>
		/// <param name="obs">The function to be notified!</param>
		public void AddObserver(ObserverDelegate obs)
		{
			_observers.OnChange(obs);
		}

		/// <summary>
		/// <see cref="BooleanObservable"/>
		/// </summary>
		public override bool IsDefined
		{
			get {return base.IsDefined;}
			set {  if (base.IsDefined == value)
					   return;
				   base.IsDefined = value;
				  _observers.Notify();
			}
		}

		/// <summary>
		/// <see cref="BooleanObservable"/>
		/// </summary>
		public override bool Value
		{
			get {return base.Value;}
			set {
					// Setting an equal value on a defined instance sends no notification.
					if (base.IsDefined && base.Value == value)
					    return;
					base.Value = value;
					if (!base.IsDefined)
					{
						base.IsDefined = true; // conditionally sends the msg already
					}
					else
					{
						_observers.Notify();
					}
				}
		}




		/// <summary>
		/// Create a deep copy of this object.
		/// </summary>
		public BooleanObservable Clone()
		{
			// As with the other observables, the copied value becomes the clone's default, so
			// marking it defined keeps the value.
			BooleanObservable rval = new BooleanObservable(Value);
			rval.IsDefined = IsDefined;
			rval._observers = _observers.Clone();
			return (rval);
		}


	}
	#endregion



	#region Probability Distributions

	/// <summary>
	/// A probability distribution.
	/// </summary>
	public interface IProbabilityDistribution
	{
		/// <summary>
		/// The mean of the distribution.
		/// </summary>
		double Mean { get; set; }
		/// <summary>
		/// The deviation of the distribution.
		/// </summary>
		double Deviation { get; set; }
		/// <summary>
		/// Obtain a random number from the distribution based on
		///  a generator.</summary>
		/// <returns>A random number.</returns>
		double Random(IUniform01RandomGenerator gen);
	}

	/// <summary>
	/// A gamma distribution.  In its most general form, a gamma distribution is a sum of
	/// exponentially distributed random numbers.  The mean and the deviation are free to change.
	/// Therefore, depending on what is given, we are forced to fiddle with the 
	/// number of exponential variables that get summed (if neither the mean nor deviation is given, they are zero and
	/// there can be no exponential variables drawn because they are all zero).
	/// </summary>
	public class GammaDistribution : IProbabilityDistribution
	{
		/// <summary>
		/// Both stored fields are the state. Mean and Deviation are derived from them: Mean =
		/// ExponentialMean * NrExponentialDraws, Deviation = sqrt(NrExponentialDraws) *
		/// ExponentialMean.
		/// </summary>
		double _exponentialMean;
		double _nrExponentialDraws = 0.0; // nr of i.i.d. exp(mean) variables

		/// <summary>
		/// Construct a <see cref="GammaDistribution"/> with a default mean (1) and deviation (0).
		/// </summary>
		public GammaDistribution()
		{
			// Mean is set before Deviation. With Deviation 0 the instance stays in the zero-draw
			// state, where ExponentialMean holds the whole mean (1.0).
			Mean = 1.0;
			Deviation = 0.0;
		}

		/// <summary>
		/// The nr of exponential draws since this gamma distribution is
		///  defined as the sum of exponentially distributed random
		///  variables.
		/// For a cast to an integer, this value should be nonnegative.
		/// </summary>
		public virtual double NrExponentialDraws
		{
			get
			{
				return _nrExponentialDraws;
			}
			set
			{
				// A zero exponential mean forces zero draws whatever is asked, so the pair never
				// describes a positive count of zero-sized draws.
				if (ExponentialMean == 0.0)
				{
					_nrExponentialDraws = 0.0; // no exponential draws if the mean is zero
					return;
				}
				// we need a positive request
				if (value < 0.0)
				{
					value = 0.0; // can't have a negative nr of draws
				}
				_nrExponentialDraws = value;
			}
		}
		/// <summary>
		///  The exponential mean.
		///  If it is set too low, it becomes 0, and correctly
		///  maintains its number of exponential draws from here on in.
		/// </summary>
		public virtual double ExponentialMean
		{
			get
			{
				return _exponentialMean;
			}
			set
			{
				// Negative and zero means are stored as 0. Storing 0 also wipes the draw count
				// below, so the two fields agree.
				if (value <= 0.0) // too low a value becomes 0
				{
					value = 0.0;
				}
				_exponentialMean = value;
				if (_exponentialMean == 0.0) // fixup!
				{
					_nrExponentialDraws = 0.0;
				}
			}
		}
		/// <summary>
		/// The mean of the distribution.
		/// Setting this value assumes that you really want to keep the standard
		///   deviation the same as before.  This may lead to a different value
		///   than what you entered if the deviation and your new mean cannot
		///   be supported by a positive exponential mean supporting a positive
		///   number of draws.  For example, what should happen if you enter
		///   a mean but no deviation?  Should the deviation be nonzero, then? Assume not!
		/// However, if the mean is negative, it is set to be zero, and the value
		///  becomes the mean (with all draws becoming zero).
		/// </summary>
		public double Mean
		{
			get
			{
				// first check zero exponential mean case.
				if (NrExponentialDraws == 0.0)
				{
					// With zero draws the distribution is deterministic, and ExponentialMean
					// carries the mean itself rather than a per-draw mean.
					return (ExponentialMean);
				}
				else
				{
					try
					{
						// Example: ExponentialMean 1.5 and 4 draws give a mean of 6.
						return (ExponentialMean * NrExponentialDraws);
					}
					catch (OverflowException) 
					{
						return (double.PositiveInfinity); 
					}
				}
			}
			set
			{
				if (value < 0.0)
				{
					value = 0.0;
				}
				// shortcut for faster computation
				if (Mean == value)
					return;
				// special zero deviation case which produces no exponential draws
				if (NrExponentialDraws == 0.0)
				{
					ExponentialMean = value;
					return;
				}
				// The deviation is captured before ExponentialMean changes, because changing it
				// alters what Deviation reports.
				double dev = Deviation;
				try
				{
					// Keeps the draw count and rescales each draw. Deviation is then restored from
					// dev. Example: mean 6, deviation 3 (ExponentialMean 1.5, 4 draws). Setting
					// Mean to 8 gives ExponentialMean 2, and restoring deviation 3 gives
					// ExponentialMean 9/8 = 1.125 and 7.11 draws. The mean is still 8.
					ExponentialMean = value / NrExponentialDraws;
				}
				catch (OverflowException) 
				{
					ExponentialMean = value; 
				}
				Deviation = dev;
			}
		}
		/// <summary>
		/// The deviation of the distribution.
		/// Setting this value assumes you'll want to keep the (current) mean.
		/// Therefore, the result may not be the value you enter.  Rather it is
		///   adjusted above 0 so that it can be paired with a positive mean value
		///   (i.e., the old mean above 0).  This can result in no draws at all if
		///   one considers the deviation alone. This will happen if you enter 
		///   a negative deviation.  Also, if you attempt to set it to 0, it sets
		///   the mean to the old mean and sets all the component exponential distributions
		///   to be 0 and there will be no more draws.
		/// </summary>
		public double Deviation
		{
			get
			{
				// Example: 4 draws with ExponentialMean 1.5 give deviation 2 * 1.5 = 3.
				return (Math.Sqrt(NrExponentialDraws) * ExponentialMean);
			}
			set
			{
				if (value < 0.0)
				{
					value = 0.0;
				}
				// faster shortcut to already being appropriately set
				if (Deviation == value)
					return;
				// zero deviation special case means no exponential draws, ie., we set everything to zero, then set the mean back
				if (value == 0.0)
				{
					// The mean is read before the draws are cleared. Once draws are 0, Mean
					// reports ExponentialMean alone. Example: mean 6 (1.5 x 4). After clearing,
					// Mean would read 1.5, so it is set back to 6, which stores 6 in
					// ExponentialMean.
					double meanValue = Mean;
					NrExponentialDraws = 0.0; // first no draws.
					Mean = meanValue;
					return;
				}
				// special case where do not have access to a valid mean therefore
				// we cannot have an exponential mean above zero or a positive nr of draws
				if (ExponentialMean == 0.0)
				{
					// With a zero mean no positive draw count is possible, so the requested
					// deviation is dropped and it stays 0.
					NrExponentialDraws = 0.0;
					return;
				}
				// otherwise, find out what exponential mean of exponential draws supports this mean and deviation
				// use truncated rounding for the nr of draws.
				double oldMean = Mean;
				try
				{
					// From mean = m*n and deviation = sqrt(n)*m it follows that m = deviation^2 /
					// mean. Example: mean 6, deviation 3 gives m = 9/6 = 1.5.
					ExponentialMean = Math.Pow(value,2)/oldMean;
				}
				catch (OverflowException) 
				{
					ExponentialMean = double.PositiveInfinity; 
				}
				try
				{
					// This gives n = (deviation/m)^2 = mean^2 / deviation^2. Example: (3/1.5)^2 =
					// 4, so the mean stays 1.5 * 4 = 6. The count need not be an integer here.
					NrExponentialDraws = Math.Pow(value / ExponentialMean,2);
				}
				catch (Exception) // any exception
				{
					// Any failure, including the Erlang override's integer conversion overflowing,
					// falls back to zero draws.
					NrExponentialDraws = 0.0; 
				}
				// With zero draws ExponentialMean carries the whole mean, so it is set back to it.
				if (NrExponentialDraws == 0.0)
					ExponentialMean = oldMean;
			}
		}

		/// <summary>
		/// <see cref="IProbabilityDistribution"/>
		/// </summary>
		public virtual double Random(IUniform01RandomGenerator gen)
		{
			// no variance?
			if (Deviation == 0.0)
				return (Mean);
			// do the scaling at the end, to avoid overflow
			try
			{
				// The unscaled gamma draw with shape NrExponentialDraws has expected value
				// NrExponentialDraws. Multiplying by Mean / NrExponentialDraws therefore gives
				// draws whose expected value is Mean.
				return (Mean *
						unScaledRandomDevroyeGamma(NrExponentialDraws, gen) /
						NrExponentialDraws);
			}
			catch (Exception) // any exception
			{
				// Any failure in drawing yields the mean instead of an exception.
				return (Mean);  // return the mean so at least something comes back
			}
		}

		// this is 'easier to understand' but really it is
		// sufficient to use random gammas for both cases.
		private static double unscaledRandomErlang(int nrExponentialDraws, IUniform01RandomGenerator gen)
		{
			double rval = 0.0;
			// simple case: integer, therefore an erlang random variable
			for (int i = 1; i <= nrExponentialDraws; i++)
			{
				// Uses 1 - NextDouble because NextDouble lies in [0,1), so the argument lies in
				// (0,1] and Log never receives 0.
				rval += -Math.Log(1.0 - gen.NextDouble);
			}
			return (rval);
		}

		private static double unScaledRandomDevroyeGamma(double nrExponentialDraws, IUniform01RandomGenerator gen)
		{
			double a = nrExponentialDraws; // parameter to gamma
			// Shape 0 means no exponential components, so the draw is exactly 0.
			if (a == 0.0)
			{
				return (0.0);
			}
			else if (a <= 1.0)
			{
				// first case, use Johnk's algorithm as outlined in Devroye
				double x,y,v,w;

				// Pairs are drawn again until v + w <= 1. The loop ends only through an accepted
				// pair.
				do
				{
					x = gen.NextDouble;
					y = gen.NextDouble;
					v = Math.Pow(x,1.0 / a);
					w = Math.Pow(y,1.0 / (1.0 - a));
				} while (!(v+w <= 1.0));
				// The accepted v is scaled by a shape-2 draw, which goes through the a > 1 branch.
				return (v * unScaledRandomDevroyeGamma(2.0,gen));
			}
			else // second case, use Ahrens and Dieter algorithm GD
			{
				// D and E depend only on the shape, so they are computed once, outside the
				// rejection loop.
				double D = a- 1;
				double E = 3.0 * a - 0.75;
				while (true)
				{
					double U = gen.NextDouble;
					double V = gen.NextDouble;
					double W = U * (1.0 - U);
					double Y = Math.Sqrt(E / W) * (U - 0.5);
					double X = D + Y;

					// Negative candidates are rejected outright. They would also make the Log(X /
					// D) test undefined.
					if (X >= 0.0)
					{
						double Z = 64.0 * Math.Pow(W,3) * Math.Pow(V,2);
						// A cheap acceptance test is tried first. The logarithmic test below runs
						// only when it fails.
						if (Z <= 1.0 - 2.0 * Math.Pow(Y,2) / X)
						{
							return (X);
						}
						if (Math.Log(Z) <= 2.0 * (D * (Math.Log(X / D)) - Y))
						{
							return (X);
						}
					}
				}
			}
		}

	}

	/// <summary>
	/// An erlang distribution which is the sum of a discrete number of exponential distributions
	///  (therefore a restricted case of the gamma distribution).  The number of exponential
	///  draws are restricted to always be an integer.
	/// </summary>
	public class ErlangDistribution : GammaDistribution
	{
		/// <summary>
		/// The nr of exponential draws since this gamma distribution is
		///  defined as the sum of exponentially distributed random
		///  variables.  This value should be nonnegative.
		/// </summary>
		public override double NrExponentialDraws
		{
			get
			{
				return base.NrExponentialDraws;
			}
			set
			{
				// Convert.ToInt32 rounds to the nearest integer, with halves going to the even one
				// (2.5 gives 2, 3.5 gives 4). Values outside the int range throw
				// OverflowException.
				base.NrExponentialDraws = Convert.ToInt32(value);
			}
		}
	}


	#endregion


	#region Undoing

	/// <summary>
	/// An object that can be restored to a previous state without knowing
	/// what that state is..;)
	/// </summary>
	public interface IRestorable
	{
		/// <summary>
		/// Save the current state in an object.
		/// </summary>
		/// <returns>An object good for restoring with.</returns>
		object Backup();
		/// <summary>
		/// Restore the current state to the passed state.
		/// </summary>
		/// <param name="backup">The state to restore.</param>
		void Restore(object backup);
	}

	/// <summary>
	/// An object that can provide a restorable state on request.
	/// This is used by the undo machinery to create the current state,
	/// so that it too can be restored if necessary.
	/// </summary>
	/// <returns></returns>
	public delegate IRestorable IRestorableProvider();

	/// <summary>
	/// An undo manager.  Controls the undo process and manages the undo stack.
	///   This is smart in that it only backs up carefully chosen states where 'undos'
	///   happen in a first-in-last-out usage pattern.  The effect is that constantly
	///   increasing areas of the file tree may be copied.
	///   Calling undo() on states following a call to toUndo() will have undesireable effects.
	/// </summary>
	public interface IUndoManager
	{
		/// <summary>
		/// The test as to whether the undo manager is full.
		/// </summary>
		bool CanUndo { get; }
		/// <summary>
		/// The test for whether or not the manager can redo an operation
		/// </summary>
		bool CanRedo { get; }
		/// <summary>
		/// Empty the undo/redo stack
		/// </summary>
		void Clear();
		/// <summary>
		/// Do an undo.
		/// </summary>
		void Undo();
		/// <summary>
		/// Do all possible undos.
		/// </summary>
		void UndoAll();
		/// <summary>
		/// Do a redo.
		/// </summary>
		void Redo();
		/// <summary>
		/// Do all possible redos
		/// </summary>
		void RedoAll();
		/// <summary>
		/// Mark the next state in the forward direction as the
		/// first state to be restored on the next undo.
		/// </summary>
		void ToUndo();
		/// <summary>
		/// Mark the next state in the backward direction as the
		/// first state to be restored on the next redo.
		/// </summary>
		void UnToUndo();
	}


	/// <summary>
	/// A default implementation of <see cref="IUndoManager"/>.
	/// </summary>
	public class UndoManager : IUndoManager
	{
		readonly IRestorableProvider _currentState;

		/// <summary>
		/// Holds backups in time order. After the first Undo following a ToUndo, the last entry is
		/// a snapshot of the state current at that moment.
		/// </summary>
		readonly ArrayList _previousStates = new ArrayList(); // a sequence of restorable states to which undo returns

		/// <summary>
		/// Example: three ToUndo calls give states [s0,s1,s2] and index 2. An Undo snapshots the
		/// current state as s3, moves to index 1 and restores s2.
		/// </summary>
		int _toNextUndoResult = -1; // the element in the sequence of restorable states to produce if next undo happens (-1 if nothing to produce)
		/// <summary>
		/// Construct an undo manager (an instance of <see cref="IUndoManager"/>).
		/// </summary>
		/// <param name="cs">A call-back function that freezes the current state for possible recovery later on in an undo operation.</param>
		public UndoManager(IRestorableProvider cs)
		{
			_currentState = cs;
		}
		IRestorable currentState
		{
			get
			{
				if (_currentState == null)
					throw new ApplicationException("UndoManager created without a state provider");
				// A fresh IRestorable is requested on every access, so each Backup and Restore
				// call works on a new state object.
				return (_currentState());
			}
		}
		/// <summary>
		/// Clear the undo manager
		/// </summary>
		public void Clear()
		{
			_previousStates.Clear();
			_toNextUndoResult = -1;
		}
		/// <summary>
		/// <see cref="IUndoManager"/>
		/// </summary>
		public bool CanUndo
		{
			get
			{
				return (_toNextUndoResult > -1);
			}
		}
		/// <summary>
		/// <see cref="IUndoManager"/>
		/// </summary>
		public bool CanRedo
		{
			get
			{
				// The -2 allows for the snapshot appended by the first undo. Example: after one
				// undo of [s0..s3] the index is 1 and 1 < 2, so Redo may move to index 2 and
				// restore s3.
				return (_toNextUndoResult < _previousStates.Count - 2);
			}
		}

		/// <summary>
		/// Ye olde blunt undo facility... Assume that no one ever wants to redo something atomically undone here, by standard means.
		/// meaning: when you do an managed undo here, you cannot go redo programmatically any more.  Hence the use of standard (and hence
		/// error-free) ToUndo and UnToUndo mechanisms.
		/// </summary>
		private void reallyUndo()
		{
			// need to first backup current state by a snapshot.
			// the current state isn't already saved as a
			// previous state for undoing to happen.  I.e., the current state is just the
			// current state.
			if (_toNextUndoResult == _previousStates.Count - 1) // first time only
			    _previousStates.Add(currentState.Backup());
			// now we can rely on the previous content to be here, so...
			_toNextUndoResult--;
		}

		/// <summary>
		/// Returns to the last state.  Clears next states (for redo) that are accessible
		///  only.  Therefore, the next undo will mark a state blocking all redos after this
		///  one until the next ToUndo() call.
		/// </summary>
		public void Undo()
		{
			if (false == CanUndo)
				return;
			reallyUndo();
			// The entry restored is the one just above the new index, the state that was saved
			// before the undone change.
			currentState.Restore(_previousStates[_toNextUndoResult + 1]);
		}

		private void reallyRedo()
		{
			// No snapshot is needed going forward; every redo target is already stored.
			_toNextUndoResult ++;
		}


		/// <summary>
		/// Goes to the next state.
		/// </summary>
		public void Redo()
		{
			if (false == CanRedo)
				return;
			reallyRedo();
			currentState.Restore(_previousStates[_toNextUndoResult + 1]);
		}

		/// <summary>
		/// Wind all the states back that are related to undoing the current state.
		/// </summary>
		public void UndoAll()
		{
			if (false == CanUndo)
				return;
			// The index is walked down to -1 first, so only the oldest state, entry 0, is
			// restored, instead of each state in turn.
			while (CanUndo)
				reallyUndo();
			currentState.Restore(_previousStates[_toNextUndoResult + 1]);
		}


		/// <summary>
		/// Wind forward undos that are related to the current state that are only
		///  redo states forward (that is: not on any trees following a ToUndo).
		/// </summary>
		public void RedoAll()
		{
			if (false == CanRedo)
				return;
			while (CanRedo)
				reallyRedo();
			// After walking to Count - 2, the restored entry is the last one, the snapshot taken
			// at the first undo.
			currentState.Restore(_previousStates[_toNextUndoResult + 1]);
		}
		private void clearRedos()
		{
			// Removes from the end down to index + 1, so everything beyond the current position is
			// dropped and the state pointed at is kept.
			for (int i = _previousStates.Count - 1; i >= _toNextUndoResult + 1; i--)
				_previousStates.RemoveAt(i); // reset the end to where we are now only (as an 'undo' happens later)
		}

		/// <summary>
		/// Backs up the current state to the undo manager so that it can
		///  be recovered if other stuff goes wrong.  States backed up as this
		///  are considered 'undoable but not redoable' so that all states
		///  represented by forward states from here are invalidated and cannot
		///  be undone or redone.
		/// </summary>
		public void ToUndo()
		{
			clearRedos(); // this means that this work is to become a definitive next state
			// The new backup is appended after the redo entries are dropped, so it always becomes
			// the last entry and the index points at it.
			_previousStates.Add(currentState.Backup()); // would ideally share trees with _previousStates[i]
			_toNextUndoResult++;
		}

		/// <summary>
		/// Unsets the undoing of the previous undo, but only if you
		///  cannot redo and the next obtainable state is in the past.
		/// <para>The idea is that if you get in trouble, and you are the last
		///  state, unwinding it does not allow you to redo the last 'uneditted'
		///  undo, and that undoing can be undone until you get back to the
		///  'editted' state... being the most recent state iff one or more
		///  calls to toUndo() have been made.  E.g.,
		///   during the course of the program, toUndo() is called before each changeState(), marking
		///   the 'last state'.  Calling Undo then reverts to this state which is the previous
		///   state at the start of the next changeState().  Calling UnToUndo restores this state
		///   as though no undo ever happened.
		/// </para></summary>
		public void UnToUndo()
		{
			if (CanRedo || !CanUndo)
				return; // lack 'catastrophe' to unundo, it just isn't there!
			// Runs only when an undo is possible and no redo is. It appends a snapshot of the
			// current state and steps the index back. The clear below then leaves the snapshot as
			// the only state above the index.
			reallyUndo();
			clearRedos(); // delete all other possible resultant states, leaving only the current state as latest state
		}
	}

	/// <summary>
	/// An observer of undo state changes: implements boolean observables which can be watched to
	/// check whether there are potential undo or redo states, and performs a restore action if there was an undo.
	/// </summary>
	public class ObservantUndoManager : IUndoManager
	{
		private readonly IUndoManager _observedUndoManager;
		private readonly ObserverDelegate _reflectCanUndoOrRedoChanged;
		private readonly ObserverDelegate _reflectRestored;
		private bool _couldUndo;
		private bool _couldRedo;
		/// <summary>
		/// Constructs a <see cref="PNMLUtilities.ObservantUndoManager"/>, which watches the undo state of the observed
		/// manager, signals changes to those watching the arguments passed, with proper null checks.
		/// </summary>
		/// <param name="um"></param>
		/// <param name="reflectCanUndoOrRedoChanged"></param>
		/// <param name="reflectRestored"></param>
		public ObservantUndoManager(IUndoManager um, ObserverDelegate reflectCanUndoOrRedoChanged, ObserverDelegate reflectRestored)
		{
			if (um == null || reflectCanUndoOrRedoChanged == null || reflectRestored == null)
				throw new NullReferenceException("BUG: " + this.GetType() + " constructors don't accept empty arguments");

			_observedUndoManager = um;
			// Starting flags come from the wrapped manager, so the first signal fires only on a
			// real change.
			_couldUndo = um.CanUndo;
			_couldRedo = um.CanRedo;
			_reflectCanUndoOrRedoChanged = reflectCanUndoOrRedoChanged;
			_reflectRestored = reflectRestored;
		}

		private void signalCanUndoOrRedoIfChanged()
		{
			// Observers are told only when either flag actually changed since the last signal.
			if (_couldUndo == CanUndo && _couldRedo == CanRedo)
				return;
			_couldUndo = CanUndo;
			_couldRedo = CanRedo;
			_reflectCanUndoOrRedoChanged();
		}
		/// <summary>
		///  <see cref="IUndoManager.CanUndo"/>
		/// </summary>
		public bool CanUndo
		{
			get
			{
				return _observedUndoManager.CanUndo;
			}
		}
		/// <summary>
		/// <see cref="IUndoManager.CanRedo"/>
		/// </summary>
		public bool CanRedo
		{
			get
			{
				return _observedUndoManager.CanRedo;
			}
		}
		/// <summary>
		/// <see cref="IUndoManager.Clear"/>
		/// </summary>
		public void Clear()
		{
			_observedUndoManager.Clear();
			signalCanUndoOrRedoIfChanged();
		}
		/// <summary>
		/// <see cref="IUndoManager.Undo"/>
		/// </summary>
		public void Undo()
		{
			_observedUndoManager.Undo();
			// _couldUndo still holds the value from before the call, so the restore callback runs
			// only when the wrapped Undo had something to undo.
			if (_couldUndo) // definitely could undo registerered in an observed way to above observer for CanUndo
				_reflectRestored();
			signalCanUndoOrRedoIfChanged();
		}
		/// <summary>
		/// <see cref="IUndoManager.UndoAll"/>
		/// </summary>
		public void UndoAll()
		{
			_observedUndoManager.UndoAll();
			if (_couldUndo) // definitely could undo registerered in an observed way to above observer for CanUndo
				_reflectRestored();
			signalCanUndoOrRedoIfChanged();
		}
		/// <summary>
		/// <see cref="IUndoManager.Redo"/>
		/// </summary>
		public void Redo()
		{
			_observedUndoManager.Redo();
			// As with Undo, the flag from before the call decides whether a restore happened.
			if (_couldRedo) // definitely could redo registerered in an observed way to above observer for CanUndo
				_reflectRestored();
			signalCanUndoOrRedoIfChanged();
		}
		/// <summary>
		/// <see cref="IUndoManager.RedoAll"/>
		/// </summary>
		public void RedoAll()
		{
			_observedUndoManager.RedoAll();
			if (_couldRedo) // definitely could redo registerered in an observed way to above observer for CanUndo
				_reflectRestored();
			signalCanUndoOrRedoIfChanged();
		}
		/// <summary>
		/// <see cref="IUndoManager.ToUndo"/>
		/// </summary>
		public void ToUndo()
		{
			_observedUndoManager.ToUndo();
			signalCanUndoOrRedoIfChanged();
		}
		/// <summary>
		/// <see cref="IUndoManager.UnToUndo"/>
		/// </summary>
		public void UnToUndo()
		{
			_observedUndoManager.UnToUndo();
			signalCanUndoOrRedoIfChanged();
		}
	}
	#endregion


    /// <summary>
    /// A transform from the one xml reader to another.
    /// Presumably it transforms the xml to_whatever
    /// based on say pnml's underlying xml by running an XSLT doc.
    /// </summary>
	public interface IXMLFilter
	{
		/// <summary>
		/// Translate the rdr XML to a possibly filtered and
		/// transformed XML from the 'output reader'.
		/// </summary>
		/// <param name="rdr">The input xml</param>
		/// <returns>The output xml</returns>
		XmlReader Translate(XmlReader rdr);
	}


	/// <summary>
	/// A filter from XSLT.
	///  The intention is that this class is used as the basis for
	///  export filters from pnml.
	/// </summary>
	public class Xslt2AnyFilter
	{
		readonly XslCompiledTransform _xsltProc = new XslCompiledTransform();

		/// <summary>
		/// Construct an XSLT based filter.
		/// </summary>
		/// <param name="xsltUrl">The xslt file to load from, relative to
		///   the installed assemblies.</param>
		public Xslt2AnyFilter(string xsltUrl)
		{
			// This is the fastest to load XSLT document format;
			// It still takes > 0.1s to load
			_xsltProc.Load(PNMLUtilities.Installation.FullPathToFile(xsltUrl));
		}

		/// <summary>
		/// Uses the xslt to transform from XML to... anything.
		/// If given non XML input, well... then you get non XML output.
		/// Because we don't really check, you could be given ascii and try
		/// to transform it to XML out in which case you'll get an exception
		/// being produced here.
		/// </summary>
		/// <param name="rdr">Something that ultimately produces XML from a parse.</param>
		/// <returns>A BinaryReader versus string because we are unsure whether there were unicode effects!.  The caller has to perform string translations himself or herself.</returns>
		public BinaryReader Xml2Any(XmlReader rdr)
		{
			// Use XPath nav to find I/O bytes on XSLT.  make sure
			// you can give it an XPathDoc containing the whole tree
			XPathDocument xd = new XPathDocument(rdr);
			XPathNavigator xn = xd.CreateNavigator();
			MemoryStream ms = new MemoryStream();
			// The transform writes with the stylesheet's own output settings, so encoding and
			// output method follow the XSLT.
			_xsltProc.Transform(xn, XmlWriter.Create(ms,_xsltProc.OutputSettings));
			// The stream is rewound so the returned reader starts from the first transformed byte.
			ms.Position = 0; // rewind
			return new BinaryReader(ms);
		}
	}
	/// <summary>
	/// A transform from the one xml reader to another.
	/// </summary>
	public class XsltXmlFilter : Xslt2AnyFilter, IXMLFilter
	{
		/// <summary>
		/// Construct an XSLT to XML filter.
		/// </summary>
		/// <param name="xsltUrl">The xslt file to load from, relative to
		///   the installed assemblies.</param>
		public XsltXmlFilter(string xsltUrl) : base(xsltUrl) {}
		/// <summary>
		/// Transforms the XML input by the set xslt file.
		/// </summary>
		/// <param name="rdr"></param>
		/// <returns></returns>
		public XmlReader Translate(XmlReader rdr)
		{
			// The transformed bytes are parsed again as XML, so a stylesheet with non-XML output
			// makes this reader fail when it is read.
			return new XmlTextReader(Xml2Any(rdr).BaseStream);
		}
	}
	/// <summary>
	/// Produces a sequence of integer IDs.
	/// </summary>
	public class IdFactory
	{
		/// <summary>
		/// Raised when the internal integer limit is reached, and is
		/// used to do something about it.  Raised the _next_ time
		/// you ask for a new ID.
		/// </summary>
		public delegate void WrapAroundEventHandler();
		int _id;
		/// <summary>
		/// An event raised when the ID factory wraps around.
		/// </summary>
		public event WrapAroundEventHandler WrapAround;


		/// <summary>
		/// The next available ID number.
		/// </summary>
		public long NextId
		{
			get
			{
				// The value checked is the one handed out last. The reset and the WrapAround event
				// happen on the call after int.MaxValue was returned. Numbering then starts again
				// at 1, so IDs can repeat.
				if (_id == int.MaxValue)
				{
					_id = 0;
					if (WrapAround != null)
						WrapAround();
				}
				// The first ID handed out is 1, never 0.
				_id++;
				return (_id);
			}
		}
	}

	/// <summary>
	/// Maps string keys to string collections, keeping the keys in insertion order.
	/// </summary>
	public class StringToStringCollection
	{
		readonly Hashtable _items = new Hashtable();
		readonly StringCollection _keys = new StringCollection();

		private void change(string id, StringCollection collection)
		{
			// Replacing the collection under an existing key keeps that key's position in
			// insertion order.
			if (!Contains(id))
			{
				_items.Add(id, collection);
				_keys.Add(id);
				return;
			}
			_items[id] = collection;
		}

		private StringCollection getItem(string id)
		{
			if (Contains(id))
				return (StringCollection)_items[id];
			return null;
		}

		/// <summary>
		/// Add a collection under a key, unless the key is already present.
		/// </summary>
		public void Add(string id, StringCollection collection)
		{
			// A duplicate key is ignored and the existing collection is kept. Use the indexer to
			// replace it.
			if (!Contains(id))
			{
				_items.Add(id, collection);
				_keys.Add(id);
			}
		}

		/// <summary>
		/// Remove the collection under a key.
		/// </summary>
		public void Remove(string id)
		{
			_items.Remove(id);
			_keys.Remove(id);
		}

		/// <summary>
		/// The number of keys.
		/// </summary>
		public int Count
		{
			get { return _items.Count; }
		}

		/// <summary>
		/// Whether there are no keys.
		/// </summary>
		public bool isEmpty
		{
			get { return Count == 0; }
		}

		/// <summary>
		/// Get (null if absent) or set the collection under a key.
		/// </summary>
		public StringCollection this[string id]
		{
			get { return getItem(id); }
			set { change(id, value); }
		}

		/// <summary>
		/// Remove all keys.
		/// </summary>
		public void Clear()
		{
			_items.Clear();
			_keys.Clear();
		}

		/// <summary>
		/// Whether the key is present.
		/// </summary>
		public bool Contains(string id)
		{
			// Membership is decided by the ordered key list, which Add, Remove, Clear and the
			// indexer keep in step with the table.
			return _keys.Contains(id);
		}

		/// <summary>
		/// Lists every key with its comma separated strings.
		/// </summary>
		public override string ToString()
		{
			string rval = "{StringToStringCollection}" + Environment.NewLine;
			foreach (string key in _keys)
				rval = rval + "*) " + key + " - " + makeString(getItem(key)) + Environment.NewLine;
			return rval;
		}

		private string makeString(StringCollection sc)
		{
			string rval = "";
			foreach (string s in sc)
				rval = rval + "," + s;
			// Drops the leading comma. An empty collection gives an empty string.
			return rval.Length > 0 ? rval.Substring(1) : rval;
		}
	}

	/// <summary>
	/// Feature switches and shared formats.
	/// </summary>
	public sealed class Features
	{
		/// <summary>
		/// The format used to show doubles.
		/// </summary>
		public const string DoubleFormat = "#######0.##";

		/// <summary>
		/// Whether experimental features are switched on.
		/// </summary>
		public static bool ExperimentalMode
		{
			get { return false; }
		}
	}

	/// <summary>
	/// Placeholder for performance counting.
	/// </summary>
	public sealed class PerformanceCounting
	{
	}

	/// <summary>
	/// Keeps a value between a min and max by constraining what can be assigned to that
	/// value.  It solely passes through the value is between the min and max values.
	/// </summary>
	public class LtdDoubleObservable : IDoubleObservable
	{
		readonly IDoubleObservable _doble;
		readonly double _min;
		readonly double _max;
		/// <summary>
		/// Construct a <see cref="LtdDoubleObservable"/>, with the constraints on a provided
		/// double observable, making it observable too.
		/// </summary>
		/// <param name="doble">The double to observe and ltd..</param>
		/// <param name="minimum">The lower constraint on doble.Value</param>
		/// <param name="maximum">The upper constraint on doble.Value</param>
		public LtdDoubleObservable(IDoubleObservable doble, double minimum, double maximum)
		{
			_doble = doble;
			_min = minimum;
			_max = maximum;
			// Assigning the wrapped value to itself pushes it through the clamp below. Example:
			// min 0, max 1 and a wrapped value of 3 give 1. The assignment also marks the wrapped
			// value defined.
			Value = Value; // constrains it to minimum and maximum by assignment!
		}
		/// <summary>
		/// Indicates whether or not the value is defined.
		/// </summary>
		public bool IsDefined
		{
			get
			{
				return _doble.IsDefined;
			}
			set
			{
				_doble.IsDefined = value;
			}
		}
		/// <summary>
		/// Gets and sets the value, but limiting it to be between the min and max.
		/// </summary>
		public double Value
		{
			get
			{
				return _doble.Value;
			}
			set
			{
				// Min and max are applied in this order, so the upper bound wins when the minimum
				// is larger than the maximum.
				_doble.Value = Math.Min(Math.Max(value,_min),_max);
			}
		}
		/// <summary>
		/// Observe the value for changes.
		/// </summary>
		/// <param name="obs"></param>
		public void AddObserver(ObserverDelegate obs)
		{
			_doble.AddObserver(obs);
		}
		/// <summary>
		/// Clone the observable, using the underlying doble observable.
		/// </summary>
		/// <returns></returns>
		public IDoubleObservable Clone()
		{
			// The clone wraps a clone of the inner observable, so it carries the same bounds and
			// the copied observers.
			return (new LtdDoubleObservable(_doble.Clone(), _min, _max));
		}
	}

	/// <summary>
	/// Used for obtaining stuff about the world around us... 
	///   certain statics are public because we cannot
	/// be sure of programs that use them first.  They have
	/// turned out to be okay, but annoying if you cannot
	/// create '_install' types in tests...
	/// </summary>
	public static class Installation
	{
		private delegate bool StringPredicate(string str);

		/// <summary>
		/// Static fields are initialised in declaration order. The versions must be gathered before
		/// s_maxAssemblyVersion, and that before s_shortVersion, which reads it.
		/// </summary>
		static readonly IDictionary<string, Version> assemblyVersions = getAssemblyVersions();
		static readonly Version s_maxAssemblyVersion = maximum(assemblyVersions.Values);
		static readonly string s_shortVersion = getShortVersion();

		/// <summary>
		/// Reads every assembly file once at type initialisation. Later reads of ProductBuildTime
		/// use the cached value.
		/// </summary>
		static readonly DateTime maxBuildTime = maximum(getAssemblyBuildTimes().Values);

		/// <summary>
		/// Find the absolute path to a program file within our installation.
		/// It will find the resource within your installation only.  It
		/// is to be used for assets (like images) within the installation.
		/// The procedure cannot find how to find an assets from installations
		/// at different architectural or physical levels... 
		///  </summary>
		/// <param name="fileName">The file to find.  It may contain other
		/// directories, like "images/x.png", well 'under' the installation.</param>
		/// <returns>The path.</returns>
		public static string FullPathToFile(string fileName)
		{
			// GetCallingAssembly inside fullPathTo sees this assembly, because the call passes
			// through here. The search therefore starts from this library's location.
			return (fullPathTo(fileName, fileExists));
		}
		/// <summary>
		/// Find the absolute path to a program file within our installation.
		/// It will find the resource within your installation only.  It
		/// is to be used for assets (like images) within the installation.
		/// The procedure cannot find how to find an assets from installations
		/// at different architectural or physical levels... 
		///  </summary>
		/// <param name="dirName">The directory to find.  It may contain other
		/// directories, like "images/x", well 'under' the installation.</param>
		/// <returns>The path.</returns>
		public static string FullPathToDirectory(string dirName)
		{
			return (fullPathTo(dirName, directoryExists));
		}

		private static string existingFileRelativeTo(string fileName, string fullPath)
		{
			// first find relative to this path
			string fileAndPath = fullPath + "\\" + fileName;
			if (File.Exists(fileAndPath))
			{
				return (fileAndPath);
			}
			// next, check if the directory is in a standard development location
			// for example if path ends in bin\release or bin\debug or obj\debug or obj\release then
			//  strip that one subdir off the end of fullpath and try again.
			string path;
			// Only a directory literally named Release, Debug, obj or bin makes the search move
			// one level up. It repeats while the parent has such a name.
			switch (Path.GetFileName(fullPath))
			{
				case "Release":
				case "Debug":
				case "obj":
				case "bin":
					path = Path.GetDirectoryName(fullPath);
					// At a root the parent path equals the path, which stops the recursion.
					if (fullPath != path)
						return (existingFileRelativeTo(fileName, path));
					else
						break;
			}
			// on failure return empty
			return "";
		}


		/// <summary>
		/// Find the file in the directory of this assembly, or above it when
		/// that directory is a build output directory.
		/// </summary>
		public static string FullPathToInstalledFile(string fileName)
		{
			return (existingFileRelativeTo(fileName, Path.GetDirectoryName(
				Assembly.GetExecutingAssembly().Location)));
		}

		/// <summary>
		/// Is this a beta distribution?
		/// </summary>
		public static bool IsBeta
		{
			get { return (true); }
		}

		private static ICollection<Assembly> getAssemblies()
		{
			ICollection<Assembly> rval = new List<Assembly>();
			// GetEntryAssembly is the starting process's executable, so only it and the assemblies
			// it references directly from its own folder (the product's, not the framework's) are counted.
			Assembly thisAssembly = Assembly.GetEntryAssembly();
			rval.Add(thisAssembly);
			foreach (AssemblyName referencedName in thisAssembly.GetReferencedAssemblies())
			{
				try
				{
					var referencedAssembly = Assembly.Load(referencedName);
					if (Path.GetDirectoryName(referencedAssembly.Location) == Path.GetDirectoryName(thisAssembly.Location))
						rval.Add(referencedAssembly);
				}
				catch (ReflectionTypeLoadException e)
				{
					// this should never happen
					throw new InstallationException("BUG: referenced, unloadable assembly", e);
				}
			}
			return rval;
		}

		private static IDictionary<string, Version> getAssemblyVersions()
		{
			IDictionary<string, Version> rval = new Dictionary<string, Version>();
			foreach (Assembly a in getAssemblies())
			{
				// Keys are full assembly names. A repeat means the same identity was loaded twice,
				// and it fails initialisation.
				if (rval.ContainsKey(a.FullName))
					throw new InstallationException("BUG: two different DLLs with the same name are being used!");
				rval.Add(a.FullName, a.GetName().Version);
			}
			return rval;
		}

		private static T maximum<T>(IEnumerable<T> comparands) where T: IComparable<T>
		{
			// An empty sequence returns default(T), which is null for Version.
			var max = default(T);
			bool first = true;
			foreach (T thisT in comparands)
			{
				// The first element is always taken, so the comparison never runs against the
				// default.
				if (first || thisT.CompareTo(max) > 0)
					max = thisT;
				first = false;
			}
			return max;
		}

		/// <summary>
		/// The maximum version of all the DLLs from the main installation
		///  assembly.
		/// </summary>
		public static Version ProductVersion
		{
			get { return s_maxAssemblyVersion; }
		}
		private static string getShortVersion()
		{
			Version productVersion = s_maxAssemblyVersion;
			// Example: version 2.1.4016.3 in beta gives "2.1r4016+". With revision 0 it gives
			// "2.1r4016".
			if (IsBeta)
				return productVersion.Major + "." + productVersion.Minor + "r" +
					productVersion.Build + (productVersion.Revision > 0 ? "+" : "");
			else
				return productVersion.Major + "." + productVersion.Minor;
		}

		/// <summary>
		/// A short representation of how the software works in terms
		///   of its major and minor version.
		/// </summary>
		public static string ShortVersion
		{
			get { return s_shortVersion; }
		}

		private static DateTime assemblyBuildTime(Assembly ass)
		{
			// this is slow, as it relies on reading part of the assembly back a step (file on disk)
			// so do these steps 3 and cache!
			string fileName = ass.Location;
			byte[] data = new byte[2048];
			Stream s = null;
			try
			{
				s = new FileStream(fileName, FileMode.Open, FileAccess.Read);
				// The PE header offset sits at byte 60 of the file, and the linker timestamp 8
				// bytes into the PE header. Both must fall inside the 2048 bytes read.
				s.Read(data, 0, 2048);
			}
			finally
			{ if (s != null) s.Close(); }
			int PEOffset = BitConverter.ToInt32(data, 60);
			int linkerTimestamp = BitConverter.ToInt32(data, PEOffset + 8);

			// The timestamp counts seconds since 1970-01-01 UTC.
			DateTime rval = new DateTime(1970, 1, 1, 0, 0, 0);
			rval = rval.AddSeconds(linkerTimestamp);
			// Only whole hours of the local UTC offset are added, so a fractional-hour offset
			// loses its minutes.
			rval = rval.AddHours(TimeZone.CurrentTimeZone.GetUtcOffset(rval).Hours);
			return rval;
		}

		private static IDictionary<string, DateTime> getAssemblyBuildTimes()
		{
			IDictionary<string, DateTime> rval = new Dictionary<string, DateTime>();
			foreach (Assembly a in getAssemblies())
			{
				if (rval.ContainsKey(a.FullName))
					throw new InstallationException("BUG: two different DLLs with the same name are being used!");

				rval.Add(a.FullName, assemblyBuildTime(a));
			}
			return rval;
		}

		/// <summary>
		/// The maximum date of the build of the DLLs from the main assembly installation.
		/// </summary>
		public static DateTime ProductBuildTime
		{
			get { return maxBuildTime; }
		}
		/// <summary>
		/// The human readable text of the product version, including the short version,
		///   the build, and the build time.
		/// </summary>
		public static string ProductVersionText
		{
			get
			{
				return "Version: " + ShortVersion + Environment.NewLine +
					 "Build: " + ProductVersion + Environment.NewLine +
				"Built on: " + ProductBuildTime.ToString("d");
			}
		}

		private static bool fileExists(string str)
		{
			return (File.Exists(str));
		}

		private static bool directoryExists(string str)
		{
			return (Directory.Exists(str));
		}

		private static string fullPathTo(string fileName, StringPredicate crit)
		{
			// find out where we are
			string myPath = Assembly.GetCallingAssembly().Location;
			DirectoryInfo dir = Directory.GetParent(myPath);
			// search directories up and down looking for fileName
			while (dir != null)
			{
				// Each level's immediate subdirectories are tried before the level itself. The
				// walk continues up to the drive root and throws only when no level matches.
				foreach (DirectoryInfo mydir in dir.GetDirectories())
				{
					string wholeFile = mydir.FullName + @"\" + fileName;
					if (crit(wholeFile))
						return (wholeFile);
				}
				string wholeFile2 = dir.FullName + @"\" + fileName;
				if (crit(wholeFile2))
					return (wholeFile2);
				dir = Directory.GetParent(dir.FullName);
			}
			throw new InstallationException(fileName + " could not be found relative to the application's location");
		}
	}
	#region Observer Pattern

	/// <summary>
	/// A procedure from here to something else.
	/// </summary>
	public delegate void ObserverDelegate();

	/// <summary>
	/// Keeps a set of observers and notifies them all on a change.
	/// </summary>
	public class Observatory
	{
		readonly ArrayList _observers = new ArrayList();

		/// <summary>
		/// Register an observer, once only; null is ignored.
		/// </summary>
		/// <param name="obs">The function to be notified.</param>
		public void OnChange(ObserverDelegate obs)
		{
			// A null observer and a duplicate delegate are both ignored, so each observer is
			// called at most once per Notify.
			if (obs != null && !_observers.Contains(obs))
				_observers.Add(obs);
		}

		/// <summary>
		/// Call every registered observer.
		/// </summary>
		public void Notify()
		{
			// iterate over a copy so observers may register while being notified
			foreach (ObserverDelegate obs in (ArrayList)_observers.Clone())
				obs();
		}

		/// <summary>
		/// Create a copy holding the same observers.
		/// </summary>
		public Observatory Clone()
		{
			Observatory rval = new Observatory();
			// Copies delegate references only; the targets are shared with the original.
			foreach (ObserverDelegate obs in _observers)
				rval._observers.Add(obs);
			return (rval);
		}
	}
	#endregion


	#region Uniform Random Generators

	/// <summary>
	/// A uniform generator for the interval [0,1)  Note that
	/// there are interface calls so you can implement Mersenne-Twister
	/// and also SIMD generators without having to change the clients.
	/// </summary>
	public interface IUniform01RandomGenerator
	{
		/// <summary>
		/// Produce a random, uniformly distributed nonnegative
		/// integer.
		/// </summary>
		int Next { get; }
		/// <summary>
		/// Produce a random, uniformly distributed double in the range [0,1)
		/// </summary>
		double NextDouble { get;}
	}

	/// <summary>
	/// Produces random, uniformly distributed doubles in the range [0,1).
	/// </summary>
	public class Uniform01RandomGenerator : IUniform01RandomGenerator
	{
		System.Random _rg;
		/// <summary>
		/// Construct a random uniform generator.
		/// </summary>
		public Uniform01RandomGenerator()
		{
			// Without a seed, System.Random seeds from the clock, so two generators created close
			// together can give the same sequence.
			_rg = new System.Random();
		}

		/// <summary>
		/// Creates a new seed to start producing stuff.  By default
		/// uses  a clock so you need to use this if you need to have
		/// the same results from multiple runs.
		/// </summary>
		protected void SetSeed(int seed)
		{
			_rg = new System.Random(seed);
		}
		/// <summary>
		/// Produce a random, uniformly distributed nonnegative
		/// integer.
		/// </summary>
		public int Next
		{
			get { return _rg.Next(); }
		}
		/// <summary>
		/// Produce a random, uniformly distributed double in the range [0,1)
		/// </summary>
		public double NextDouble
		{
			get
			{ return _rg.NextDouble(); }
		}
	}

	/// <summary>
	/// A 'seedable' uniform, that is one that can always pull from the
	/// same sequence for comparison purposes.  This is good when
	/// you need to use stochastic mechanisms in calculations but need
	/// to test and reproduce the results [and not via static random data].
	///  For applications where heavy statistics are used, you should
	///   write static data in a file, and load that.
	/// </summary>
	public interface ISeedableUniform01RandomGenerator : IUniform01RandomGenerator
	{
		/// <summary>
		/// Get/set the seed
		/// </summary>
		int Seed { get; set; }
	}

	/// <summary>
	/// A 'seedable' uniform, that is one that can always pull from the
	/// same sequence for comparison purposes.  This is good when
	/// you need to use stochastic mechanisms in calculations but need
	/// to test and reproduce the results [and not via static random data].
	/// </summary>
	public class SeedableUniform01RandomGenerator : Uniform01RandomGenerator, ISeedableUniform01RandomGenerator
	{
		int _seed;
		/// <summary>
		/// Constuct with a given seed.
		/// </summary>
		/// <param name="seed"></param>
		public SeedableUniform01RandomGenerator(int seed) : this()
		{
			// Calls the parameterless constructor first, then reseeds, so the clock-seeded
			// generator is replaced.
			Seed = seed; // this seeds with the specified seed value and keeps it
		}
		/// <summary>
		/// Construct with a seed based on the current time (ticks on C# Clock).
		/// </summary>
		public SeedableUniform01RandomGenerator()
		{
			// Seed still reads the default 0 here, so a generator built this way reports 0
			// although it was seeded from the clock.
			_seed = Seed;
		}
		/// <summary>
		/// The seed for the random number generator.  Setting
		/// this will set a new seed.  You can get an existing
		/// seed back made by the random number generator if it has
		/// been set.  Going back from the beginning is not as simple
		/// as setting it to the time...
		/// </summary>
		public int Seed
		{
			get { return _seed; }
			set
			{
				// Reseeding restarts the sequence. Setting the same seed again replays the same
				// draws.
				SetSeed(value);
				_seed = value;
			}
		}
	}

	#endregion
}
namespace PNMLUtilities
{
	/// <summary>
	/// Manage the XML infrastructure:  translation to schema-checked XML, and transformation from schema-checked
	/// XML to non-XML
	/// </summary>
	public static class XML
	{
		private static readonly char[] RootNamespaceManager_colon = new char[] { ':' };
		/// <summary>
		/// A namespace manager specialized for the PNML library.
		/// </summary>
		public class FixedNamespaceManager : XmlNamespaceManager
		{
			/// <summary>
			/// Construct a specialized namespace manager.  It lets you have the for_ouput 
			/// filters with prefixes needed for the XSLT from input.
			/// </summary>
			public FixedNamespaceManager() : base(new NameTable()) {}
			/// <summary>
			/// A testing procedure as to whether or not we have a namespace, and if so does
			/// the passed prefix match the one for the namespace?
			/// </summary>
			public override bool HasNamespace(string pfx)
			{
				// Enumerating the manager yields the prefixes in scope. A prefix not in that list
				// is reported absent without asking the base class.
				foreach (string p in this)
				{
					if (p == pfx)
						return (base.HasNamespace(p));
				}
				return false;
			}
			/// <summary>
			/// Finds a prefix.  Linearly searches until it finds the target prefix, then it delegates
			/// to the parent class in order to enable shadows...
			/// </summary>
			/// <param name="pfx"></param>
			/// <returns></returns>
			public override string LookupNamespace(string pfx)
			{
				foreach (string p in this)
				{
					if (p == pfx)
						return (base.LookupNamespace(p));
				}
				return (null);
			}
			/// <summary>
			/// Finds the prefix for a namespace.
			/// </summary>
			/// <param name="ns"></param>
			/// <returns></returns>
			public override string LookupPrefix(string ns)
			{
				foreach (string p in this)
				{
					// Returns the first prefix in enumeration order whose namespace matches, or
					// null when none does.
					if (base.LookupNamespace(p) == ns)
						return (p);
				}
				return (null);
			}
		}
		/// <summary>
		/// Used to create a document XmlTextReader that means that we can access the
		/// outer XML of a node.  We want to do this because we have a writer that wants
		/// an XmlReader of the internals of a schema object, and things were otherwise
		/// being lost (i.e., the outer xml tags!)
		/// </summary>
		public static XmlTextReader TextReaderFromReader(XmlReader rdr)
		{
			// Skips leading declarations and whitespace so ReadOuterXml starts at an element and
			// keeps its own tags.
			rdr.MoveToContent();
			XmlTextReader rval = new XmlTextReader(new StringReader(rdr.ReadOuterXml()));
			// The source reader is closed here. Callers must not read from it afterwards.
			rdr.Close();
			return rval;
		}
		/// <summary>
		/// Find the root namespace manager so that we can say //ns:transition/ns:connect for example
		/// to refer to some root element level named 'connect' within the xmlns 'ns' namespace.
		/// to the document and hence will refer back to the schema version.  This must be found
		/// from the root as we know it (as it is the document's root).
		/// </summary>
		public static XmlNamespaceManager RootNamespaceManager(XmlDocument xdoc)
		{
			// have a look at the xslt.  // Firstly find the document's root element
			XmlNode doc = xdoc.DocumentElement;
			FixedNamespaceManager rval = new FixedNamespaceManager();
			// find the namespace as an attribute
			string ns = doc.NamespaceURI;
			// add an alias to the namespace manager for future searches
			rval.AddNamespace(doc.GetPrefixOfNamespace(ns), ns);
			// look for other namespaces
			foreach (XmlAttribute xa in doc.Attributes)
			{
				var comps = xa.Name.Split(RootNamespaceManager_colon);
				// Only attributes named xmlns:prefix split into two parts. A plain xmlns attribute
				// has one part and is skipped, since the root namespace is added above.
				if (comps.Length == 2 && comps[0] == "xmlns")
				{ // it's a namespace setting element
					rval.AddNamespace(comps[1], xa.Value);
				}
			}
			return rval;
		}
	}
}

#region Serialization Stuff

static class AssemblyVersionProvider
{
	internal const string VelvonixVersion = "2.1";
	internal const int LatestAssemblySVNRevision = 4016;
	internal const bool AssemblyHasUncommittedSVNChanges = false;
	internal const string Version = VelvonixVersion + ".4016" + "." + "0";

	internal const string FileVersion = VelvonixVersion + ".4016" + "." + "0";
}
#endregion
