using System;
using System.Windows.Forms;

using JALBERIO.Network;

namespace JALBERIO.PlugIns.LON.Common
{
	/// <summary>
	/// EditTextualItemForm is a basic form that handles Textual JALBERIO.Network.IJCIValues.
	/// You provide the current value by calling the Set(...) method. The new value as set by
	/// the operator is stored in NewValue property. If the operator cancels the operation
	/// the NewValue will be identical to the OldValue.
	/// </summary>
	public class EditTextualItemForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TextBox currentValueTB;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button setValueBt;
		private System.Windows.Forms.Button cancelBt;
		private System.Windows.Forms.Label enumNameLb;
		private System.Windows.Forms.TextBox newValueTB;

		private System.ComponentModel.IContainer components = null;

		public EditTextualItemForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		/// <summary>This value is assigned orignal value that is displayed
		/// by the control dialog. Use it to set the contents of the 
		/// control to a desired value.
		/// </summary>
		public JALBERIO.Network.IJCIValue OriginalValue
		{
			get
			{
				return _valueOrig;
			}
			set
			{
				_valueOrig = value;
				_varType = _valueOrig.VarType;
				
				if( _varType.category != TypeCategory.TEXTUAL)
					throw ( new Exception("EditTextualItem can handle only Textual fields") );
				// Type indexes not listed here keep whatever MaxLength the box already has: 30
				// from the designer, or the limit left by an earlier assignment.
				switch (_varType.typeIndex)
				{
					case 36:
						newValueTB.MaxLength = 30;
						break;
					case 37:
						newValueTB.MaxLength = 15;
						break;
					case 7:
						newValueTB.MaxLength = 1;
						break;
					default:
						break;
				}

				// Text boxes are touched below, so this setter must run on the UI thread; the
				// assert checks that only in debug builds.
				System.Diagnostics.Debug.Assert(this.InvokeRequired == false, "Wrong thread!!!");
				currentValueTB.Text = _valueOrig.ToString();
			}
		}

		/// <summary>This is the value that was chosen by the operator. Use
		/// it to check to see if the operator really sets a new value and
		/// sets current value of the item.</summary>
		public JALBERIO.Network.IJCIValue NewValue
		{
			get
			{
				return _valueNew;
			}
			set
			{
				_valueNew = value;
			}
		}

		private IJCIValue _valueOrig = null;
		private IJCIValue _valueNew = null;
		private IJCIType _varType = null;

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		
		/// <summary>
		/// Reads _valueOrig, so OriginalValue must be set before the operator can press OK.
		/// </summary>
		private void setValueBt_Click(object sender, System.EventArgs e)
		{
			// The typed text is turned into a value of the original's type. Only OK replaces
			// NewValue; Cancel leaves it as it was.
			_valueNew = _valueOrig.VarType.createInstance(newValueTB.Text);
			this.DialogResult = DialogResult.OK;
		}

		private void cancelBt_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.currentValueTB = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.setValueBt = new System.Windows.Forms.Button();
			this.cancelBt = new System.Windows.Forms.Button();
			this.enumNameLb = new System.Windows.Forms.Label();
			this.newValueTB = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// currentValueTB
			// 
			this.currentValueTB.Location = new System.Drawing.Point(72, 64);
			this.currentValueTB.Name = "currentValueTB";
			this.currentValueTB.ReadOnly = true;
			this.currentValueTB.Size = new System.Drawing.Size(56, 20);
			this.currentValueTB.TabIndex = 1;
			this.currentValueTB.Text = "";
			this.currentValueTB.Visible = false;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 64);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(48, 23);
			this.label1.TabIndex = 2;
			this.label1.Text = "Current";
			this.label1.Visible = false;
			// 
			// setValueBt
			// 
			this.setValueBt.Location = new System.Drawing.Point(144, 64);
			this.setValueBt.Name = "setValueBt";
			this.setValueBt.TabIndex = 3;
			this.setValueBt.Text = "OK";
			this.setValueBt.Click += new System.EventHandler(this.setValueBt_Click);
			// 
			// cancelBt
			// 
			this.cancelBt.Location = new System.Drawing.Point(232, 64);
			this.cancelBt.Name = "cancelBt";
			this.cancelBt.TabIndex = 3;
			this.cancelBt.Text = "&Cancel";
			this.cancelBt.Click += new System.EventHandler(this.cancelBt_Click);
			// 
			// enumNameLb
			// 
			this.enumNameLb.Location = new System.Drawing.Point(16, 8);
			this.enumNameLb.Name = "enumNameLb";
			this.enumNameLb.Size = new System.Drawing.Size(48, 23);
			this.enumNameLb.TabIndex = 2;
			this.enumNameLb.Text = "Name";
			// 
			// newValueTB
			// 
			this.newValueTB.Location = new System.Drawing.Point(16, 32);
			this.newValueTB.MaxLength = 30;
			this.newValueTB.Name = "newValueTB";
			this.newValueTB.Size = new System.Drawing.Size(288, 20);
			this.newValueTB.TabIndex = 4;
			this.newValueTB.Text = "";
			// 
			// EditTextualItemForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(320, 102);
			this.Controls.Add(this.newValueTB);
			this.Controls.Add(this.setValueBt);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.currentValueTB);
			this.Controls.Add(this.cancelBt);
			this.Controls.Add(this.enumNameLb);
			this.Name = "EditTextualItemForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Edit value...";
			this.ResumeLayout(false);

		}
		#endregion
	}
}
