namespace Velvonix.Registry
{
    using System;
    using PNMLUtilities;

    /// <summary>
    /// Boolean preference kept in the application's registry key under its own name. A stored
    /// value is read once, at construction; every later change of the value is written back, and
    /// undefining removes the stored value, so the default applies again in the next session.
    /// </summary>
    public class HKCUBooleanObservable : BooleanObservable
    {
        private readonly string _key;

        public HKCUBooleanObservable(string key, bool defaultValue) : base(defaultValue)
        {
            _key = key;
            object stored = ObjectByString.Default[key];
            bool b;
            if (stored != null && bool.TryParse(stored.ToString(), out b)) base.Value = b;
        }

        public override bool Value
        {
            get { return base.Value; }
            set
            {
                bool changed = !base.IsDefined || base.Value != value;
                base.Value = value;
                if (changed) ObjectByString.Default[_key] = value.ToString();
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
