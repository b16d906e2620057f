/*
 * A modal WinForms dialog for editing one numeric value within a min/max range, with a unit label
 * and an optional "Invalid" state. The constructor or the Value setter calls _init, which picks
 * the measure system from the value (SI when there is none) and reads decimals, bounds, unit label
 * and format string from that system. It then shows the value and records it as the entry value.
 * On OK, pInRange checks the text against the bounds, and the value is rounded and rebuilt through
 * the numeric type in the same measure system. The Invalid checkbox swaps the text box between the
 * type's Invalid value and the entry value.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Signals;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;

namespace JALBERIO.UI.Editors.Items
{
	/// <summary>
	/// Description résumée de FrmNumeric.
	/// </summary>
	internal class FrmNumeric : System.Windows.Forms.Form, IItemEditor
	{

		#region  Champs internes 

		/// <summary>Variables nécessaires au concepteur.</summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Label lblUnits;
		private System.Windows.Forms.Label lblMax;
		private System.Windows.Forms.Label Label4;
		private System.Windows.Forms.Label lblMin;
		private System.Windows.Forms.Label Label2;
		private System.Windows.Forms.Label lblVarName;
		private System.Windows.Forms.Button btnOK;
		protected internal System.Windows.Forms.CheckBox chkInvalid;
        private JALBERIO.UI.UserControls.NumericBox txtValue;

		/// <summary>
		/// Null unless the edited type also implements ISignalType.
		/// </summary>
		protected ISignalType _anaType;
		private INumericType _numType;
		private INumericValue _numValue;
		private double _min;
		private double _max;
		private int _decimals;
		private eMeasureSystem _measureSystem;
		private string _formatString;
		private bool _loading = false;

		/// <summary>
		/// Text shown when the value was loaded; FrmNumeric_Load captures it again when the form is
		/// shown.
		/// </summary>
		private string m_strEnterValue;
		/// <summary>
		/// Presentation value at load time, kept so OK can keep its full precision and unchecking
		/// Invalid can restore it.
		/// </summary>
		private double m_dblEnterValue;

		/// <summary>
		/// Half a unit of the last displayed decimal, e.g. 2 decimals give 0.005; it is the
		/// tolerance for deciding the user left the value unchanged.
		/// </summary>
		private double _epsilon;

		#endregion 

		#region  Code généré par le Concepteur Windows Form 

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Méthode requise pour la prise en charge du concepteur - ne modifiez pas
		/// le contenu de cette méthode avec l'éditeur de code.
		/// </summary>
		private void InitializeComponent()
		{
			btnCancel = new Button();
			lblUnits = new Label();
			chkInvalid = new CheckBox();
			lblMax = new Label();
			Label4 = new Label();
			lblMin = new Label();
			Label2 = new Label();
			lblVarName = new Label();
			btnOK = new Button();
			txtValue = new UI.UserControls.NumericBox();
			SuspendLayout();
			//
			//btnCancel
			//
			btnCancel.DialogResult = DialogResult.Cancel;
			btnCancel.Location = new System.Drawing.Point(188, 130);
			btnCancel.Name = "btnCancel";
			btnCancel.Size = new System.Drawing.Size(80, 24);
			btnCancel.TabIndex = 2;
			btnCancel.Text = "&Cancel";
			btnCancel.Click += new EventHandler(btnCancel_Click);
			//
			//lblUnits
			//
			lblUnits.Font = new System.Drawing.Font("Verdana", 8.25f, FontStyle.Bold, GraphicsUnit.Point, System.Convert.ToByte(0));
			lblUnits.Location = new System.Drawing.Point(172, 51);
			lblUnits.Name = "lblUnits";
			lblUnits.Size = new System.Drawing.Size(96, 23);
			lblUnits.TabIndex = 28;
			lblUnits.Text = "[ ]";
			//
			//chkInvalid
			//
			chkInvalid.Font = new System.Drawing.Font("Verdana", 8.25f, FontStyle.Regular, GraphicsUnit.Point, System.Convert.ToByte(0));
			chkInvalid.Location = new System.Drawing.Point(12, 3);
			chkInvalid.Name = "chkInvalid";
			chkInvalid.Size = new System.Drawing.Size(184, 24);
			chkInvalid.TabIndex = 27;
			chkInvalid.Text = "Invalid";
			chkInvalid.CheckedChanged += new EventHandler(chkInvalid_CheckedChanged);
			//
			//lblMax
			//
			lblMax.BorderStyle = BorderStyle.Fixed3D;
			lblMax.Location = new System.Drawing.Point(156, 99);
			lblMax.Name = "lblMax";
			lblMax.Size = new System.Drawing.Size(110, 24);
			lblMax.TabIndex = 26;
			lblMax.TextAlign = ContentAlignment.MiddleCenter;
			//
			//Label4
			//
			Label4.BackColor = Color.RoyalBlue;
			Label4.BorderStyle = BorderStyle.Fixed3D;
			Label4.Font = new System.Drawing.Font("Verdana", 8.25f, FontStyle.Regular, GraphicsUnit.Point, System.Convert.ToByte(0));
			Label4.ForeColor = Color.White;
			Label4.Location = new System.Drawing.Point(156, 83);
			Label4.Name = "Label4";
			Label4.Size = new System.Drawing.Size(110, 16);
			Label4.TabIndex = 25;
			Label4.Text = "Max Value";
			Label4.TextAlign = ContentAlignment.MiddleCenter;
			//
			//lblMin
			//
			lblMin.BorderStyle = BorderStyle.Fixed3D;
			lblMin.Location = new System.Drawing.Point(12, 99);
			lblMin.Name = "lblMin";
			lblMin.Size = new System.Drawing.Size(110, 24);
			lblMin.TabIndex = 24;
			lblMin.TextAlign = ContentAlignment.MiddleCenter;
			//
			//Label2
			//
			Label2.BackColor = Color.RoyalBlue;
			Label2.BorderStyle = BorderStyle.Fixed3D;
			Label2.Font = new System.Drawing.Font("Verdana", 8.25f, FontStyle.Regular, GraphicsUnit.Point, System.Convert.ToByte(0));
			Label2.ForeColor = Color.White;
			Label2.Location = new System.Drawing.Point(12, 83);
			Label2.Name = "Label2";
			Label2.Size = new System.Drawing.Size(110, 16);
			Label2.TabIndex = 23;
			Label2.Text = "Min Value";
			Label2.TextAlign = ContentAlignment.MiddleCenter;
			//
			//lblVarName
			//
			lblVarName.Font = new System.Drawing.Font("Verdana", 8.25f, FontStyle.Regular, GraphicsUnit.Point, System.Convert.ToByte(0));
			lblVarName.Location = new System.Drawing.Point(12, 35);
			lblVarName.Name = "lblVarName";
			lblVarName.Size = new System.Drawing.Size(184, 16);
			lblVarName.TabIndex = 22;
			lblVarName.Text = "Value";
			//
			//btnOK
			//
			btnOK.Location = new System.Drawing.Point(94, 131);
			btnOK.Name = "btnOK";
			btnOK.Size = new System.Drawing.Size(88, 23);
			btnOK.TabIndex = 1;
			btnOK.Text = "&OK";
			btnOK.Click += new EventHandler(setValueBt_Click);
			//
			//txtValue
			//
            txtValue.Location = new System.Drawing.Point(12, 51);
            txtValue.MaxLength = 32767;
            txtValue.Name = "txtValue";
            txtValue.NaNText = "Invalid";
            txtValue.Size = new System.Drawing.Size(154, 20);
			txtValue.TabIndex = 0;
            txtValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
			//
			//FrmNumeric
			//
			AcceptButton = btnOK;
			AutoScaleDimensions = new SizeF(6f, 13f);
			AutoScaleMode = AutoScaleMode.Font;
			CancelButton = btnCancel;
			ClientSize = new System.Drawing.Size(269, 160);
			Controls.Add(txtValue);
			Controls.Add(btnCancel);
			Controls.Add(lblUnits);
			Controls.Add(chkInvalid);
			Controls.Add(lblMax);
			Controls.Add(Label4);
			Controls.Add(lblMin);
			Controls.Add(Label2);
			Controls.Add(lblVarName);
			Controls.Add(btnOK);
			FormBorderStyle = FormBorderStyle.FixedToolWindow;
			MaximumSize = new System.Drawing.Size(275, 184);
			MinimumSize = new System.Drawing.Size(275, 184);
			Name = "FrmNumeric";
			ShowInTaskbar = false;
			StartPosition = FormStartPosition.CenterParent;
			Text = "Edit Value";
			Load += new EventHandler(FrmNumeric_Load);
			ResumeLayout(false);
		}

		#endregion 

		/// <summary>
		/// Builds the controls only; no type or value is set, so Value must be assigned before the
		/// dialog is used.
		/// </summary>
		protected internal FrmNumeric() : base()
		{
			this.InitializeComponent();
		}

		/// <remarks>Méthode constructeur après l'appel pour l'initialisation de Windows Forms</remarks>
		internal FrmNumeric(string caption, INumericType oType, INumericValue oValue) : base()
		{
			// Suppresses chkInvalid_CheckedChanged while _init sets the checkbox programmatically.
			this._loading = true;
			this.InitializeComponent();

			this.lblVarName.Text = caption;
			this._init(oType, oValue);
			this._loading = false;
		}

		/// <summary>
		/// Accepts the literal "Invalid" and anything double.Parse accepts after commas become
		/// dots; empty or whitespace-only text is rejected.
		/// </summary>
		private bool pValidateNumber(string strValue)
		{
			strValue = strValue.Trim();

			if (strValue.Length == 0)
				return false;

			if (strValue == "Invalid")
				return true;

			strValue = strValue.Replace(',', '.');
			bool b = false;
			try
			{
				double d = double.Parse(strValue);
			}
			catch (Exception ex)
			{
				b = true;
				string s = ex.Message;
			}

			return (!b);
		}

		/// <summary>
		/// Returns true without parsing when Invalid is checked. Otherwise an out-of-range entry is
		/// clamped in the text box to the violated bound, and false keeps the dialog open.
		/// </summary>
		private bool pInRange()
		{
			bool b = true;
			string strValue = null;

			if (this.chkInvalid.Checked == true)
				return true;

			// Parses with the current culture and no comma replacement, unlike pValidateNumber.
			double nVal = double.Parse(this.txtValue.Text);
			string s = null;

			if (nVal > this._max)
			{
				b = false;
				strValue = this._max.ToString();
				s = "The value is greater than " + this._max.ToString();
			}
			// Checked after the max test, so if min exceeds max the min message and bound win.
			if (nVal < this._min)
			{
				b = false;
				strValue = this._min.ToString();
				s = "The value is less than " + this._min.ToString();
			}
			
			if (!b)
			{
				MessageBox.Show(this, s, "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				this.txtValue.Text = strValue;
				//Select the text to always perform the same action on the MessageBox
				this.txtValue.Focus();
				this.txtValue.SelectAll();
			}

			return b;
		}


		/// <summary>
		/// Initialisation des composants communs à tous les constructeurs.
		/// </summary>
		protected void _init(INumericType oType, INumericValue oValue)
		{
			ISystemUoM oSystem = null;
			this._numValue = oValue; // Ne pas clonner la valeur : il sera clonné dans la propriété "Value" de la classe qui appelera cet éditeur
			this._numType = oType;
			if (oType is ISignalType)
			{
				this._anaType = oType as ISignalType;
			}
			// The unit system and format string are read in the value's system.
			this._measureSystem = oValue != null ? oValue.System : eMeasureSystem.SI;
			// Bounds, decimals and unit label all come from this unit system, so changing the
			// measure system requires a new _init call.
			oSystem = this._numType.UnitsOfMeasures[this._measureSystem];

			this._formatString = "{0:" + this._numType.GetFormatString(this._measureSystem) + "}";
			if (!(this._numValue == null))
			{
				this._measureSystem = this._numValue.System;
			}
			else
			{
				this._measureSystem = eMeasureSystem.SI;
				// A missing value becomes the type's Invalid value in SI when the type allows it,
				// otherwise the type's default.
				if (oType.HasInvalid)
				{
					this._numValue = (INumericValue)this._numType.Invalid;
					this._numValue.System = this._measureSystem;
				}
				else
				{
					this._numValue = this._numType.GetDefault() as INumericValue;
				}
			}

			this.chkInvalid.Enabled = oType.HasInvalid;
			// The checkbox can be checked only when the type supports Invalid, and it disables the
			// text box.
			this.chkInvalid.Checked = (oType.HasInvalid && this._numValue.IsInvalid);
			this.txtValue.Enabled = !this.chkInvalid.Checked;

			this._decimals = oSystem.Decimals;
			this._min = oSystem.Min;
			this._max = oSystem.Max;
    
			this.pShowMinAndMaxValues();

			this.lblUnits.Text = "";
			if (!(oSystem.Unit.Label == ""))
			{
				this.lblUnits.Text = "[" + oSystem.Unit.Label + "]";
			}
			this._epsilon = Math.Pow(10, -oSystem.Decimals) / 2;

			double dblValue = Math.Round(this._numValue.ToNumeric(), this._decimals);
			if (this._numValue.IsInvalid)
			{
				// This replacement number is never displayed, because the invalid branch below
				// writes the literal text instead.
				dblValue = this._numType.UnitsOfMeasures[this._measureSystem].Invalid;
			}

			if (this._numValue.IsInvalid)
			{
				this.txtValue.Text = "Invalid";
			}
			else
			{
				this.txtValue.Text = string.Format(this._formatString, dblValue);
			}
            
            // The unrounded presentation value, not the displayed text, becomes the reference for
            // the epsilon comparison on OK.
            this.m_dblEnterValue = this._numValue.PresentationValue;
			this.m_strEnterValue = this.txtValue.Text;
		}

		private void pShowMinAndMaxValues()
		{
			// Bounds with magnitude of 1e10 or more switch to exponential notation so huge limits
			// stay readable in the labels.
			if (Math.Abs(_min) < 1e10)
			{
				lblMin.Text = String.Format(_formatString, _min);
			}
			else
			{
				lblMin.Text = String.Format("{0:E}", _min);
			}
			if (Math.Abs(_max) < 1e10)
			{
				lblMax.Text = String.Format(_formatString, _max);
			}
			else
			{
				lblMax.Text = String.Format("{0:E}", _max);
			}
		}

		/// <summary>
		/// Overrides the unit system's bounds; a later _init through Value or UnitsSystem resets
		/// them, so call this afterwards.
		/// </summary>
		internal void ForceRange(double nMin, double nMax)
		{
			this._min = nMin;
			this._max = nMax;
			this.pShowMinAndMaxValues();
		}

		private void FrmNumeric_Load(object sender, EventArgs e)
		{
			this.m_strEnterValue = this.txtValue.Text; // Sauvegarde l'ancienne valeur !
		}

		private void setValueBt_Click(System.Object sender, System.EventArgs e)
		{
			if (this.pInRange())
			{
				double nRoundedVal;
				// With Invalid checked, the numeric payload of the current (invalid) value is
				// reused instead of parsing the text.
				if (this.chkInvalid.Checked && _numType.HasInvalid)
				{
					nRoundedVal = this._numValue.ToNumeric();
				}
				else
				{
                    nRoundedVal = double.Parse(this.txtValue.Text);
				}
				nRoundedVal = Math.Round(nRoundedVal, this._decimals);

                // Keeps the original precision when the edit did not change the value: entry
                // 3.14159 with 2 decimals shows 3.14, and 3.14 lies within 0.005 of it, so 3.14159
                // is stored.
                if (BaseConverter.DoubleEquals(nRoundedVal, this.m_dblEnterValue, this._epsilon) == true)
                    nRoundedVal = this.m_dblEnterValue;

                // A new value object is built rather than the loaded one mutated, in the same
                // measure system the dialog displayed.
                this._numValue = this._numType.CreateValue(nRoundedVal, this._measureSystem) as INumericValue;
                if (this.chkInvalid.Checked == true && this._numType.HasInvalid)
                    this._numValue.IsInvalid = true;

                this.DialogResult = System.Windows.Forms.DialogResult.OK;
                this.Close();
            }
        }

        private void btnCancel_Click(System.Object sender, System.EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }

        private char pGetLastChar(string strText)
        {
            if (strText.Length > 0)
            {
                return strText.ToCharArray()[strText.Length - 1];
            }
            return '\0';
        }

        private void txtValue_TextChanged(System.Object sender, System.EventArgs e)
        {
            this.btnOK.Enabled = pValidateNumber(this.txtValue.Text);
        }

        /// <summary>
        /// Ignored during construction. Checking with Invalid support replaces the current value
        /// with the type's Invalid value. Checking without it is reverted.
        /// </summary>
        private void chkInvalid_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            if (this._loading == false)
            {
                if (this.chkInvalid.Checked)
                {
                    if (this._numType.HasInvalid)
                    {
                        // Remplacer la valeur par Invalid, cela facilite grandement le travail suivant
                        this.txtValue.Enabled = false;
                        this.txtValue.Text = this.txtValue.NaNText;
                        this._numValue = (INumericValue)this._numType.Invalid;
                    }
                    else
                    {
                        this.chkInvalid.Checked = false;
                    }
                }
                else
                {
                    // Restores the entry value with default ToString, not _formatString, so more
                    // decimals than the display format may appear.
                    this.txtValue.Text = this.m_dblEnterValue.ToString();
                    this.txtValue.Enabled = true;
                    this.txtValue.Focus();
                    this.txtValue.SelectAll();
                }

            }
        }

		/// <summary>
		/// The getter returns the value OK produced, or, after Cancel, whatever the checkbox
		/// handler left, so read it together with DialogResult.
		/// </summary>
		public IValue Value
		{
			get
			{
                return this._numValue;
			}
            set
            {
                this._init(value.Type as INumericType, value as INumericValue);
            }
		}

		public void ShowEditor()
		{
			// Blocks until OK or Cancel closes the form.
			this.ShowDialog();
		}

        /// <summary>
        /// Requires a current value; it moves that value to the new system and reruns _init so
        /// bounds, decimals, units and format follow it.
        /// </summary>
        public eMeasureSystem UnitsSystem
        {
            set
            {
                this._measureSystem = value;
                this._numValue.System = value;
                this._init(this._numType, this._numValue);
            }
        }

        #region IItemEditor Members

        public System.Windows.Forms.Control ControlOwner
        {
            get
            {
                return this.Owner;
            }
            set
            {
                // A non-Form control yields a null owner.
                this.Owner = value as Form;
            }
        }

        public System.Windows.Forms.FormStartPosition StartPos
        {
            get
            {
                return this.StartPosition;
            }
            set
            {
                this.StartPosition = value;
            }
        }

        System.Windows.Forms.DialogResult IItemEditor.DialogResult
        {
            get { return this.DialogResult; }
        }

        #endregion
    }
}
