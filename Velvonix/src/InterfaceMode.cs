using BaseControls;

namespace Velvonix
{
	/// <summary>
	/// Type of mode of interaction with diagram.
	/// </summary>
	public enum InterfaceMode {none, editing, handGaming, autoGaming}

	/// <summary>
	/// Immutable result of an interface mode object result.
	/// </summary>
	public class InterfaceModeImmutable
	{
		private InterfaceMode _mode;

		/// <summary>
		/// Immutable status of interface mode.
		/// </summary>
		public InterfaceModeImmutable(InterfaceMode mode) {this._mode = mode;}

		/// <summary>
		/// Current mode.
		/// </summary>
		public InterfaceMode Value {get {return _mode;}}

		/// <summary>
		/// To be used by <see cref="InterfaceModeObservable"/> object only.
		/// </summary>
		protected void DoSetValue(InterfaceMode mode) {_mode = mode;}

		public bool InEditMode {get {return this.Value == InterfaceMode.editing;}}
		public bool InManualGameMode {get {return this.Value == InterfaceMode.handGaming;}}
		public bool InAutogameMode {get {return this.Value == InterfaceMode.autoGaming;}}
	}

	/// <summary>
	/// Settable and observable interface mode object.
	/// </summary>
	public class InterfaceModeObservable : InterfaceModeImmutable
	{
        public delegate void ChangedEventHandler();
		private ChangedEventHandler ChangedEvent;
		public InterfaceModeObservable(InterfaceMode initialMode) : base(initialMode){}
		public event ChangedEventHandler Changed {add {ChangedEvent += value;} remove {ChangedEvent -= value;}}
		public void SetValue(InterfaceMode m)
		{
			// Setting the same mode again raises no event.
			if (Value == m) return;
			DoSetValue(m);
			if (ChangedEvent != null) ChangedEvent();
		}
	}

}
