/*
 * Gives each token case a sequence number drawn from one shared static IdFactory at construction,
 * so cases can be ordered by creation through CompareTo or the static Compare, and printed as that
 * number.
 */
using System;
using PNML.Observation;
using PNMLUtilities;

namespace PNML
{
    public sealed class PNMLCase : Deletable, IComparable
    {
        #region Static fields

        private static readonly IdFactory seqNrGenerator = new IdFactory();

        #endregion

        /// <summary>
        /// The type that token cases are checked against.
        /// </summary>
        public static System.Type Type
        {
            get { return typeof(PNMLCase); }
        }

        public bool OfTypeID(System.Type type)
        {
            return type.IsInstanceOfType(this);
        }

        #region IComparable Members

        /// <summary>
        /// Null, or any object that is not a PNMLCase, gives -1, so this case sorts before it.
        /// </summary>
        public int CompareTo(object obj)
        {
            if (obj == null) return -1;
            if (!(obj is PNMLCase)) return -1;
            PNMLCase other = (PNMLCase)obj;
            return Compare(this, other);
        }

        /// <summary>
        /// Orders by SeqNr and places null after every case: Compare(null, c) is 1, Compare(c,
        /// null) is -1, and two nulls are equal.
        /// </summary>
        public static int Compare(PNMLCase c1, PNMLCase c2)
        {
            if (c1 == null)
            {
                if (c2 == null) return 0;
                return 1;
            }
            else
            {
                if (c2 == null) return -1;
                return c1.SeqNr.CompareTo(c2.SeqNr);
            }
        }

        #endregion

        /// <summary>
        /// A sequence number indicating when this case was created.
        /// </summary>
        private readonly long _seqNr;
        public PNMLCase()
        {
            // The generator is static, so every case in the process draws from the same sequence.
            _seqNr = seqNrGenerator.NextId;
        }

        #region Getters

        /// <summary>
        /// A sequence number identifying this case.
        /// </summary>
        public long SeqNr
        {
            get { return _seqNr; }
        }

        #endregion

        #region Overriders

        public override string ToString()
        {
            return SeqNr.ToString();
        }

        #endregion
    }
}
