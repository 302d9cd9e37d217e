using System.Drawing;

namespace PNML.Collections
  {
  public interface IPointEnumerator 
    { Point Current {get;}
      bool MoveNext();
      void Reset();
    }
  
  /// <summary>
  /// Collection of Points in 2-space.
  /// </summary>
  public interface IPointEnumerable 
    { IPointEnumerator GetEnumerator();
    }

  /// <summary>
  /// A list of points.
  /// </summary>
  public interface IPoints : IPointEnumerable
    { void Clear();
      void Add(Point value);
      void Remove(Point value);
      bool Contains(Point value);
      void AddRange(IPoints items);
      /// <summary>
      /// Clone gives a separate list, while Reversed and Offset change the list itself.
      /// </summary>
      Points Clone();
      
      /// <summary>
      /// In-place reversal of their order.
      /// </summary>
      Points Reversed();
      
      /// <summary>
      /// In-place translation.
      /// </summary>
      void Offset(int x,int y);
      /// <summary>
      /// Count items in the list.
      /// </summary>
      int Count {get;}
      /// <summary>
      /// Retrieve/set a Points at a specific position.
      /// </summary>
      Point this[int index]
        { get;set;
        }
      /// <summary>
      /// Positional insertion.
      /// </summary>
      void Insert(int index,Point p);

      /// <summary>
      /// Remove element by position.
      /// </summary>
      void RemoveAt(int index);
    }
  }
