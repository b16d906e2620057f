/*
 * Shows a block of bytes as a hex dump in three read-only side-by-side text boxes: start
 * addresses, hex bytes and characters. setData stores the start address and bytes, then
 * updateControl rebuilds all three texts row by row, calling makeRow, makeAddress and makeAsciiRow
 * for each row.
 */
namespace JALBERIO.UI
{
	using System;
	using System.Drawing;
	using System.Windows.Forms;
	using System.ComponentModel;

	/// <summary>
	/// Represent a control which visaulize a piece of memory
	/// </summary>
	public class MemoryDumpControl : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.TextBox dumpTA;
		private System.Windows.Forms.TextBox addressTA;
		private System.Windows.Forms.TextBox asciiTA;

		private ushort _address;
		private byte[] _memoryBytes;

		public int nBytesPerRow = 16;


		public MemoryDumpControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		public void setData (ushort address, byte[] memoryBytes)
		{
			_address = address;
			_memoryBytes = memoryBytes;
			updateControl();
		}
		
		private void updateControl()
		{
			if (_memoryBytes == null)
				dumpTA.Text = "No data to display";
			else
			{
				string txt = "";
				string txt_ascii = "";
				string txt_address = "";
				// Integer division means only whole rows are shown: 40 bytes at 16 per row gives 2
				// rows, and the last 8 bytes are not displayed. nBytesPerRow must be nonzero.
				int rows = _memoryBytes.Length/nBytesPerRow;
				
				for (int i = 0; i < rows; i++)
				{
					txt = txt + makeRow (_memoryBytes, i*nBytesPerRow, nBytesPerRow) + "\r\n";
					txt_ascii = txt_ascii + makeAsciiRow (_memoryBytes, i*nBytesPerRow, nBytesPerRow) + "\r\n";
					// The sum is an int, so it does not wrap at 0xFFFF: 0xFFF8 + 16 is shown as
					// 10008.
					txt_address = txt_address + makeAddress (_address + i*nBytesPerRow) + "\r\n";		
				}
				dumpTA.Text = txt;
				asciiTA.Text = txt_ascii;
				addressTA.Text = txt_address;

			}
			
		}
		
		
		#region Component Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.dumpTA = new System.Windows.Forms.TextBox();
			this.addressTA = new System.Windows.Forms.TextBox();
			this.asciiTA = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// dumpTA
			// 
			this.dumpTA.AcceptsReturn = true;
			this.dumpTA.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.dumpTA.Location = new System.Drawing.Point(88, 24);
			this.dumpTA.Multiline = true;
			this.dumpTA.Name = "dumpTA";
			this.dumpTA.ReadOnly = true;
			this.dumpTA.Size = new System.Drawing.Size(408, 168);
			this.dumpTA.TabIndex = 3;
			this.dumpTA.Text = "";
			// 
			// addressTA
			// 
			this.addressTA.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.addressTA.Location = new System.Drawing.Point(16, 24);
			this.addressTA.Multiline = true;
			this.addressTA.Name = "addressTA";
			this.addressTA.ReadOnly = true;
			this.addressTA.Size = new System.Drawing.Size(56, 168);
			this.addressTA.TabIndex = 2;
			this.addressTA.Text = "";
			// 
			// asciiTA
			// 
			this.asciiTA.Font = new System.Drawing.Font("Courier New", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.asciiTA.Location = new System.Drawing.Point(512, 24);
			this.asciiTA.Multiline = true;
			this.asciiTA.Name = "asciiTA";
			this.asciiTA.ReadOnly = true;
			this.asciiTA.Size = new System.Drawing.Size(144, 168);
			this.asciiTA.TabIndex = 4;
			this.asciiTA.Text = "";
			// 
			// MemoryDumpControl
			// 
			this.Controls.Add(this.dumpTA);
			this.Controls.Add(this.addressTA);
			this.Controls.Add(this.asciiTA);
			this.Name = "MemoryDumpControl";
			this.Size = new System.Drawing.Size(680, 216);
			this.ResumeLayout(false);

		}


		#endregion
		
		/// <summary>
		/// create a string representation, compatible with a fixed char view
		/// </summary>
		/// <param name="data">data to visualize</param>
		/// <param name="offset">offset from which start </param>
		/// <param name="nBytes">numebr of byte to display</param>
		/// <returns>string representation</returns>
		private string makeRow(byte[] data, int offset, int nBytes)
		{
			string txt = "";
			for (int i = 0; i < nBytes; i++)
			{
				// "X" gives uppercase hex with no padding, so a single digit is padded with a
				// leading zero: 10 becomes "A", then "0A ". Every byte takes three characters.
				string res = data[offset + i].ToString("X");
				if (res.Length == 1)
					txt = txt + "0" + res + " ";
				else
					txt = txt + res + " ";
			}
			return txt;
		}
		private string makeAsciiRow (byte[] data, int offset, int nBytes)
		{
			string txt = "";
			for (int i = 0; i < nBytes; i++)
			{
				char res;
				// Byte values 9 to 126 are shown as characters; all others are shown as '.'.
				if (data[offset + i] > 8 && data[offset + i] < 127) // printable char
					res = (char) data[offset + i];
				else
					res = '.';
				txt += res;
			}
			return txt;
		}
		private string makeAddress (int address)
		{
			// The address is not padded: 16 becomes "10".
			return address.ToString("X");
		}
	}
}
