using System;
using System.Windows.Forms;

namespace JALBERIO.Catalogue.CatalogueManager
{
	/// <summary>
	/// Shown while a package is added to the catalogue.
	/// </summary>
	public partial class PleaseWait : Form
	{
		public PleaseWait()
		{
			InitializeComponent();
		}
	}
}
