using System;
using System.Diagnostics.CodeAnalysis;
using System.Collections.Generic;
using PNMLUtilities;

namespace PNML.Collections 
{
    /// <summary>
    /// What is noramlly IEnumerable<see cref="T"/> (but with IsSingleton implemented).
    /// </summary>
    public interface IPNMLsRO<T> : IPNMLEnumerable<T> where T : class
    {
        /// <summary>
        /// Read an arbitrary member. If there is no member, <c>null</c> is returned.
        /// </summary>
        T One { get; }
        
        /// <summary>
        /// Read a random member. If there is no member, <c>null</c> is returned.
        /// </summary>
        T Any(IUniform01RandomGenerator gen);

        /// <summary>
        /// Is this element a member? Equivalent to the "in" operator.
        /// </summary>
        bool Contains(T item);
        
        /// <summary>
        /// A safe sequential copy of the same object.
        /// </summary>
        PNMLs<T> Clone();

        /// <summary>
        /// Is there just one member? Equivalent to the Count == 1 operation in the UML specification.
        /// </summary>
        bool IsSingleton { get; }
        
        /// <summary>
        /// Is there no member at all? Equivalent to the Count == 0 operation in the UML specification.
        /// </summary>
        bool IsEmpty { get; }

        /// <summary>
        /// Equivalent to the subseteq operator.
        /// </summary>
        bool Includes(IPNMLEnumerable<T> items);
        
        /// <summary>
        /// Equivalent to subseteq in both directions, i.e. elements may be ordered differently.
        /// </summary>
        bool HasSameElementsAs(IPNMLEnumerable<T> items);
    }

    /// <summary>
    /// A sequence of objects that preserves order of addition, i.e. probably not a set.
    /// </summary>
    public interface IPNMLsCountableRO<T> : IPNMLsRO<T> where T : class
    {
        /// <summary>
        /// The count of members. Equivalent to the Size() operation in the UML specification.
        /// </summary>
        int Count { get; }
    }

    /// <summary>
    /// Write side of a collection; the read side is separate so a type can expose only one of them.
    /// </summary>
    public interface IPNMLsWO<T> where T : class
    {
        void Add(T item);

        void Remove(T item);
        
        void AddRange(IPNMLEnumerable<T> items);
        
        void RemoveRange(IPNMLEnumerable<T> items);

        void Clear();
    }

    public interface IPNMLs<T> : IPNMLsRO<T>, IPNMLsWO<T> where T : class
    {
    }

    public interface IPNMLsCountable<T> : IPNMLs<T>, IPNMLsCountableRO<T> where T : class
    {
    }

    /// <summary>
    /// Pop removes or steps back past the most recent member; it yields null when empty.
    /// </summary>
    public interface IPNMLStack<T> : IPNMLs<T> where T : class
    {
        T Pop();
    }

    /// <summary>
    /// Unpop moves forward again over members Pop stepped back past.
    /// </summary>
    public interface IPNMLUpStack<T> : IPNMLStack<T> where T : class
    {
        T Unpop();
    }

    /// <summary>
    /// Matches each element of type <see cref="S"/> to exactly one element of type <see cref="T"/> and back.
    /// </summary>
    public interface IPNMLBijectionRO<S,T> : IPNMLMappingRO<S,T> where S : class where T : class
    {
        /// <summary>
        /// The original object for which this is the image.
        /// </summary>
        S Original(T image);
    }

    public interface IPNMLBijectionWO<S, T> : IPNMLMappingWO<S, T> where S : class where T : class
    {
        void SetOriginal(T image, S original);
    }

    public interface IPNMLBijection<S, T> : IPNMLBijectionRO<S, T>, IPNMLBijectionWO<S, T> where S : class where T : class
    {
    }

    /// <summary>
    /// Map each element of type <see cref="S"/> to an element of type <see cref="T"/>.
    /// </summary>
    public interface IPNMLMappingRO<S,T> where S : class where T : class
    {
        /// <summary>
        /// The image of the given element. Source must be among Domain.
        /// </summary>
        T Of(S original);

        /// <summary>
        /// The elements that this maps things from.
        /// </summary>
        IPNMLsRO<S> Domain { get; }

        /// <summary>
        /// The elements that this maps things to.
        /// </summary>
        IPNMLsRO<T> Range { get; }
    }

    /// <summary>
    /// Setting a null image removes the original from the domain in the shipped implementation.
    /// </summary>
    public interface IPNMLMappingWO<S, T> where S : class where T : class
    {
        void SetOf(S original, T image);
    }

    public interface IPNMLMapping<S, T> : IPNMLMappingRO<S, T>, IPNMLMappingWO<S, T> where S : class where T : class
    {
    }

    /// <summary>
    /// Members with weight zero are not stored, so they are not enumerated.
    /// </summary>
    public interface IPNMLWeightedSetRO<T> : IPNMLEnumerable<T> where T : class
    {
        bool IsEmpty { get; }

        /// <returns>The weight of the element <param name="elem"/>.</returns>
        double Weight(T elem);

        /// <summary>
        /// Sum of all member weights; random picking scales the draw by this value.
        /// </summary>
        double TotalWeight { get; }
        
        T Any(IUniform01RandomGenerator gen);
    }

    public interface IPNMLWeightedSetWO<T> : IPNMLEnumerable<T> where T : class
    {
        /// <summary>
        /// A weight of zero or below removes the element.
        /// </summary>
        void SetWeight(T elem, double w);

        void Clear();

        void AddWeightedSet(IPNMLWeightedSetRO<T> ws);
    }

    public interface IPNMLWeightedSet<T> : IPNMLWeightedSetRO<T>, IPNMLWeightedSetWO<T> where T : class
    {
    }

    /// <summary>
    /// Multiset: each member carries a count, and members with count zero are not enumerated.
    /// </summary>
    public interface IPNMLBagRO<T> : IPNMLEnumerable<T> where T : class
    {
        bool IsEmpty { get; }

        /// <summary>
        /// Sum of all counts, e.g. {a:2, b:3} gives 5.
        /// </summary>
        int TotalCount { get; }

        int Count(T elem);

        T Any(IUniform01RandomGenerator gen);

        bool Equals(IPNMLBagRO<T> bag);
    }

    public interface IPNMLBagWO<T> where T : class
    {
        void Clear();

        void AddBag(IPNMLBagRO<T> bag);

        /// <summary>
        /// Negative counts are clamped to zero, which removes the element.
        /// </summary>
        void SetCount(T elem, int n);

        void Add(T elem);

        void Remove(T elem);
    }

    public interface IPNMLBag<T> : IPNMLBagRO<T>, IPNMLBagWO<T> where T : class
    {
    }
}
