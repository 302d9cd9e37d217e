namespace Velvonix.Registry
{
    using System;
    using PNMLUtilities;

    /// <summary>
    /// Persists a flag that lives elsewhere (a drawing feature of PNMLImaging) under a registry
    /// name. Reads and writes go to the wrapped flag, so its users see every change; the wrapper
    /// follows the wrapped flag and tells its own observers, whoever changed it.
    /// </summary>
    public class AsHKCUBooleanObservable : BooleanObservable
    {
        private readonly string _key;
        private readonly BooleanObservable _wrapped;

        public AsHKCUBooleanObservable(string key, BooleanObservable wrapped) : base(wrapped.Value)
        {
            _key = key;
            _wrapped = wrapped;
            object stored = ObjectByString.Default[key];
            bool b;
            if (stored != null && bool.TryParse(stored.ToString(), out b)) _wrapped.Value = b;
            base.Value = _wrapped.Value;
            _wrapped.AddObserver(reflectWrapped);
        }

        private void reflectWrapped()
        {
            // Notifies this wrapper's observers only when the value really changed.
            base.Value = _wrapped.Value;
        }

        public override bool Value
        {
            get { return _wrapped.Value; }
            set
            {
                bool changed = !_wrapped.IsDefined || _wrapped.Value != value;
                _wrapped.Value = value;
                if (changed) ObjectByString.Default[_key] = value.ToString();
            }
        }

        public override bool IsDefined
        {
            get { return _wrapped.IsDefined; }
            set
            {
                if (_wrapped.IsDefined == value) return;
                _wrapped.IsDefined = value;
                if (!value) ObjectByString.Default[_key] = null;
            }
        }
    }
}
