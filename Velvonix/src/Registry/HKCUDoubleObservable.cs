namespace Velvonix.Registry
{
    using System;
    using System.Globalization;
    using PNMLUtilities;

    /// <summary>
    /// Numeric counterpart of <see cref="HKCUBooleanObservable"/>: read from the registry at
    /// construction, written back on each change (as invariant text, so "1.5" reads back the same
    /// under any culture), removed when undefined.
    /// </summary>
    public class HKCUDoubleObservable : DoubleObservable
    {
        private readonly string _key;

        public HKCUDoubleObservable(string key, double defaultValue) : base(defaultValue)
        {
            _key = key;
            object stored = ObjectByString.Default[key];
            double d;
            if (stored != null && double.TryParse(stored.ToString(), NumberStyles.Float, CultureInfo.InvariantCulture, out d))
                base.Value = d;
        }

        public override double Value
        {
            get { return base.Value; }
            set
            {
                bool changed = !base.IsDefined || base.Value != value;
                base.Value = value;
                if (changed) ObjectByString.Default[_key] = value.ToString("R", CultureInfo.InvariantCulture);
            }
        }

        public override bool IsDefined
        {
            get { return base.IsDefined; }
            set
            {
                if (base.IsDefined == value) return;
                base.IsDefined = value;
                if (!value) ObjectByString.Default[_key] = null;
            }
        }
    }
}
