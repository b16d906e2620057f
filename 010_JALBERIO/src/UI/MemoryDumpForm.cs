/*
 * A form where the user types a hex address and presses Dump to read 256 bytes through the
 * supplied IMemoryDumper. The bytes are shown in the dump control at 16 per row.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using JALBERIO.Common;
using JALBERIO.Network.LON;

namespace JALBERIO.UI
{
	public class MemoryDumpForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TextBox addressTB;
		private System.Windows.Forms.TextBox textBox1;
		private MemoryDumpControl memoryDumpControl;
		private System.Windows.Forms.Button dumpBt;
		private IMemoryDumper _memoryDumper;

		/// <summary>
		/// The read-only "0x" box sits left of the address box, so the user types bare hex digits.
		/// </summary>
		private void InitializeComponent()
		{
			this.addressTB = new System.Windows.Forms.TextBox();
			this.dumpBt = new System.Windows.Forms.Button();
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.memoryDumpControl = new JALBERIO.UI.MemoryDumpControl();
			this.SuspendLayout();
			// 
			// addressTB
			// 
			this.addressTB.Location = new System.Drawing.Point(48, 32);
			this.addressTB.Name = "addressTB";
			this.addressTB.Size = new System.Drawing.Size(64, 20);
			this.addressTB.TabIndex = 1;
			this.addressTB.Text = "0000";
			// 
			// dumpBt
			// 
			this.dumpBt.Location = new System.Drawing.Point(128, 32);
			this.dumpBt.Name = "dumpBt";
			this.dumpBt.TabIndex = 2;
			this.dumpBt.Text = "Dump";
			this.dumpBt.Click += new System.EventHandler(this.dumpBt_Click);
			// 
			// textBox1
			// 
			this.textBox1.Location = new System.Drawing.Point(16, 32);
			this.textBox1.Name = "textBox1";
			this.textBox1.ReadOnly = true;
			this.textBox1.Size = new System.Drawing.Size(24, 20);
			this.textBox1.TabIndex = 1;
			this.textBox1.Text = "0x";
			this.textBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			// 
			// memoryDumpControl
			// 
			this.memoryDumpControl.Location = new System.Drawing.Point(8, 64);
			this.memoryDumpControl.Name = "memoryDumpControl";
			this.memoryDumpControl.Size = new System.Drawing.Size(672, 216);
			this.memoryDumpControl.TabIndex = 0;
			// 
			// MemoryDumpForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(688, 278);
			this.Controls.Add(this.memoryDumpControl);
			this.Controls.Add(this.dumpBt);
			this.Controls.Add(this.addressTB);
			this.Controls.Add(this.textBox1);
			this.Name = "MemoryDumpForm";
			this.Text = "MemoryDump";
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public MemoryDumpForm(IMemoryDumper memoryDumper)
		{
			InitializeComponent();

			_memoryDumper = memoryDumper;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void dumpBt_Click(object sender, System.EventArgs e)
		{
			string addressStr = addressTB.Text;
			int address;
			try
			{
				// AllowHexSpecifier accepts bare hex digits with no "0x" prefix, so "1A0" gives
				// 416. Text that is not hex reports the parse error and reads nothing.
				address       = Int32.Parse(addressStr,System.Globalization.NumberStyles.AllowHexSpecifier);
			}
			catch (FormatException ex)
			{
				MessageBox.Show(this, ex.Message, this.Text);
				return;
			}

			byte[] bytes   = _memoryDumper.readMemory((uint)address, 256);

			// The row width is set before the data so the control lays out the 256 bytes as 16
			// rows of 16.
			memoryDumpControl.nBytesPerRow = 16;
			memoryDumpControl.setData((ushort)address, bytes);
		}
	}
}
