using System;
using System.Windows.Forms;

namespace Velvonix
{
	/// <summary>
    /// Class containing the executable's Main method. Note that all controls of the main frame are defined in <see cref="MainForm"/> and its subsidiary classes.
	/// </summary>
	public sealed class MainContainer
	{
		/// <summary>
        /// Method performed when executable <c>Velvonix.exe</c> is started.
		/// </summary>
		[STAThread]
		public static void Main()
		{
			try
			{
                // Turns off the framework's check for control access from a non-UI thread, for the
                // whole application.
                Control.CheckForIllegalCrossThreadCalls = false;
				Application.Run(new MainForm());
			}
			catch (Exception ex)
			{
				switch (MessageBox.Show("Sorry, but Velvonix has run into a critical problem: " + ex.Message, "Fatal error!", MessageBoxButtons.AbortRetryIgnore))
				{
					// Retry starts a fresh message loop on a new main form by calling Main again;
					// each retry after a further failure nests one level deeper.
					case DialogResult.Retry: Main(); break;
					// Ignore rethrows out of Main, so the process ends with the unhandled
					// exception.
					case DialogResult.Ignore: throw ex;
				}
			}
		}
	}
}
