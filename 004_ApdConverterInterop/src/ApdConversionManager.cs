using System.Windows.Forms;
using System.Runtime.InteropServices;
namespace ApdConverterInterop
{
	/// <summary>
	/// Exposes a method that launches the apd converter tool. Used only for interop.
	/// </summary>
	
	[ComVisible(true)]
	public class ApdConversionManager
	{

        /// <summary>
        /// The database path used to launch the form with.
        /// </summary>
        private string _dbPath;
		
		/// <summary>
		/// Stores the database path used for a launch.
		/// </summary>
		/// <param name="dbPath">The database path.</param>
		[ComVisible(true)]
		public void Init(string dbPath)
		{
			_dbPath = dbPath;
		}

		/// <summary>
		/// Launches the converter tool.
		/// </summary>
		/// <param name="OldFile">The file to convert.</param>
		[ComVisible(true)]
		public int LaunchConverter(string OldFile)
		{
			int result = 0;

			try
			{
                // _dbPath is null unless Init ran first; the form receives whatever value is
                // stored.
                FrmApdConverter form = new FrmApdConverter(_dbPath, OldFile);
                // Blocks until the dialog closes, so Result is read only afterwards.
                form.ShowDialog();
                result = form.Result;

			}

			catch 
			{
				// Any exception while building or showing the form is reported to the caller as
				// this code instead of crossing the interop boundary.
				result = (int)FormResult.ConversionFails;
			}


			return result;
		}

	}
}
