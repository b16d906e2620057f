#pragma warning disable 108

using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls {
	public class NumericPointEditor : PointEditor {
		INumericDataPoint mPoint;
		bool mHasSecondary;

		System.ComponentModel.IContainer components = null;

		public NumericPointEditor() {
			InitializeComponent();

			txtInvalidLabel.DataBindings.Add("Enabled", chkShowInvalid, "Checked");
			lblInvalidLabel.DataBindings.Add("Enabled", chkShowInvalid, "Checked");
		}

		protected override System.Windows.Forms.DialogResult OnShowDialog() {
			mPoint = (INumericDataPoint)this.Point.DataPoint;
			InitializeView();
			return base.OnShowDialog();
		}

		private void InitializeView() {
			// initialize general page
			this.txtPointName.Text = mPoint.PointLabel;
			this.txtPointName.CharactersController = this.Display.CharactersInfo;
			this.txtPointName.MaxLength = Display.MaxStringLength;

			this.chkReadOnly.Enabled =  mPoint.IsDisplayWritable;
			this.chkReadOnly.Checked = mPoint.ReadOnly;
			this.chkReadOnly.CheckedChanged +=new EventHandler(chkReadOnly_CheckedChanged);
			
			this.cboAccountLevels.SetLevels(this.Application.AvailablePasswordLevels);
			this.cboAccountLevels.SelectedAccountLevel = mPoint.PasswordLevel;
			this.cboAccountLevels.Enabled = AccountsLevelEnabled 
				&& mPoint.IsDisplayWritable  && !chkReadOnly.Checked;
			this.lblAccountLevel.Enabled = AccountsLevelEnabled && mPoint.IsDisplayWritable;

			this.cboAccountLevels.Visible = Display.SupportsPasswords;
			this.lblAccountLevel.Visible = Display.SupportsPasswords;
			
			// init invalid
			this.txtInvalidLabel.CharactersController = Display.CharactersInfo;
			this.txtInvalidLabel.MaxLength = this.mPoint.DataSize;
			this.txtInvalidLabel.Text = this.mPoint.InvalidLabel;
			
			bool enableInvalid = (this.mPoint.ReferencedItem.Type 
				as INumericType).NativeType != eNativeType.BOOL;

			SetInvalidEnabled(enableInvalid);

			this.chkShowInvalid.Checked= mPoint.SendInvalid;

			// init datasize
			this.dataSizeEditor.MaxDataSize = mPoint.MaxDataSize;
			this.UomEditor0.MaxDataSize = mPoint.DataSize;
			this.UomEditor1.MaxDataSize = mPoint.DataSize;
			this.dataSizeEditor.DataSize = mPoint.DataSize;
			this.dataSizeEditor.DataSizeChanged += // set this after init values
				new EventHandler(this.dataSizeEditor_DataSizeChanged );

			InitUomRepresentation(mPoint.Representations[0], UomEditor0);

			if (mPoint.Representations.Count > 1) {
				InitUomRepresentation(mPoint.Representations[1], UomEditor1);
				mHasSecondary = true;
			}

			this.UomEditor0.UomLabelEnabled = Display.PointsInfo.CanEditUoMLabel;
			this.UomEditor0.UnitOfMeasureChanged += 
				new EventHandler(HanldeUnitOfMeasureChanged);
			this.UomEditor1.UomLabelEnabled = Display.PointsInfo.CanEditUoMLabel;
			this.UomEditor1.UnitOfMeasureChanged += 
				new EventHandler( HanldeUnitOfMeasureChanged);

			this.UomEditor1.Visible = mPoint.Representations.Count > 1;
		}

		private void chkReadOnly_CheckedChanged(object sender, EventArgs e) {
			cboAccountLevels.Enabled = AccountsLevelEnabled && ! chkReadOnly.Checked;
		}

		private void HanldeUnitOfMeasureChanged(object sender, EventArgs e) {
			UpdateAllRanges();
		}

		private void SetInvalidEnabled( bool enabled) {
			txtInvalidLabel.Enabled = enabled;
			chkShowInvalid.Enabled = enabled;
			lblInvalidLabel.Enabled = enabled;
		}

		private void dataSizeEditor_DataSizeChanged(object sender, EventArgs e) {
			int dataSize = this.dataSizeEditor.DataSize;
			txtInvalidLabel.MaxLength = dataSize;

			if (txtInvalidLabel.Text.Length > dataSize)
				txtInvalidLabel.Text = txtInvalidLabel.Text.Substring(0, txtInvalidLabel.MaxLength);

			UpdateAllRanges();
		}
		
		private void InitUomRepresentation(INumericRepresentation numericRepresentation, 
			NumericRepresentationEditor editor) {

			editor.BeginInit();	

			editor.ValidityEnabled = this.mPoint.IsDisplayWritable;
			editor.IsValidityRangeSelected = numericRepresentation.IsSelected;
			editor.UnitName = numericRepresentation.UoMSystem.ToString();

			editor.SetMaxDecimals(this.mPoint.MaxDecimals);
			editor.DecimalDigits = numericRepresentation.DecimalDigits;

			editor.SetConversionUnit(numericRepresentation.ConversionFunction.Unit);
			editor.SetTypeBaseUnit((mPoint.ReferencedItem.Type as INumericType)
				.UnitsOfMeasures[eMeasureSystem.SI].Unit);
			
			List<ISystemUoM> conversionUnits = mPoint.GetUoMs(
				numericRepresentation.UoMSystem, this.Display);
			
			editor.SetUnitsOfMeasure(conversionUnits,this.Display.CharactersInfo, this.Display.MaxStringLength);
			editor.SelectedUnitOfMeasure = numericRepresentation.ConversionFunction;
			
			editor.UomLabel = numericRepresentation.UoMLabel;
			
			editor.SetValidityRange(this.mPoint);
			editor.RangeMin = numericRepresentation.Min;
			editor.RangeMax = numericRepresentation.Max;
			
			editor.EndInit();
		}

		private void UomEditor_ValidityRangeSelected(object sender, EventArgs e) {
			int dataSize = this.dataSizeEditor.DataSize;

			if (sender == UomEditor0) {
				UomEditor1.IsValidityRangeSelected = false;
				UomEditor0.RangeMin = mPoint.ConvertValue(UomEditor1.RangeMin,
					UomEditor1.GetConversionUnit(), UomEditor0.GetConversionUnit(),
					dataSize, UomEditor0.DecimalDigits);
					
				UomEditor0.RangeMax = mPoint.ConvertValue(UomEditor1.RangeMax,
				   UomEditor1.GetConversionUnit(), UomEditor0.GetConversionUnit(),
				   dataSize, UomEditor0.DecimalDigits);
			}

			if (sender == UomEditor1) {
				UomEditor0.IsValidityRangeSelected = false;
				UomEditor1.RangeMin = mPoint.ConvertValue(UomEditor0.RangeMin,
					UomEditor0.GetConversionUnit(), UomEditor1.GetConversionUnit(),
					dataSize, UomEditor1.DecimalDigits );

				UomEditor1.RangeMax = mPoint.ConvertValue(UomEditor0.RangeMax,
					UomEditor0.GetConversionUnit(), UomEditor1.GetConversionUnit(),
					dataSize, UomEditor1.DecimalDigits);
			}
			
		}

		private void UomEditor0_StatusChanged(object sender, EventArgs e) {
			CheckConsistence();
		}

		private void txtPointName_TextChanged(object sender, System.EventArgs e) {
			if (!IsInitializing) {
				CheckConsistence();
				bool hasName = true;

				if (!hasName)
					this.errProvider.SetError(this.txtPointName,
						"Please provide a point name");
				else
					this.errProvider.SetError(this.txtPointName, null);
				
			}
		}

		
		
		private void CheckConsistence() {
			if (!IsInitializing) {
				bool  consistent0 = !this.UomEditor0.HasErrors;
				bool  consistent1 = true;
				bool consistent = true;

				if (mHasSecondary)
					consistent1 = !this.UomEditor1.HasErrors;

				this.IsValid = consistent0 && consistent1 && consistent;
			}
		}
		
		
		private void btnOk_Click(object sender, System.EventArgs e) {
			mPoint.PointLabel = this.txtPointName.Text;

			mPoint.PasswordLevel = cboAccountLevels.SelectedAccountLevel;
			mPoint.ReadOnly = chkReadOnly.Checked;

			mPoint.InvalidLabel = this.txtInvalidLabel.Text;
			mPoint.DataSize = this.dataSizeEditor.DataSize;
			mPoint.SendInvalid = this.chkShowInvalid.Checked;

			UpdateUnitOfMeasure(mPoint.Representations[0], this.UomEditor0);
			if (mHasSecondary)
				UpdateUnitOfMeasure(mPoint.Representations[1], this.UomEditor1);
		}

		void UpdateUnitOfMeasure( INumericRepresentation unit,
			NumericRepresentationEditor editor) {

			unit.IsSelected = editor.IsValidityRangeSelected;
			unit.DecimalDigits = editor.DecimalDigits;
			unit.ConversionFunction = editor.SelectedUnitOfMeasure;
			unit.UoMLabel = editor.UomLabel ;
			unit.Min = editor.RangeMin;
			unit.Max = editor.RangeMax;
		}


		
		protected bool AccountsLevelEnabled
		{
			get {return (Display.SupportsPasswords && Application.Accounts.Count >0);}
		}

		private void NumericPointEditor_Load(object sender, EventArgs e) {
			
		}

		private void UpdateAllRanges() {
			int dataSize = this.dataSizeEditor.DataSize;
			bool maxDataSizeChanged = UomEditor0.MaxDataSize < dataSize;
			
			UomEditor0.MaxDataSize = dataSize;
			UomEditor0.RangeMin = maxDataSizeChanged ? UomEditor0.CompleteRangeMin : UomEditor0.RangeMin;
			UomEditor0.RangeMax = maxDataSizeChanged ? UomEditor0.CompleteRangeMax : UomEditor0.RangeMax;
			UomEditor0.UpdateRange(); 
			
			UomEditor1.MaxDataSize = dataSize;
			UomEditor1.RangeMin = maxDataSizeChanged ? UomEditor1.CompleteRangeMin : UomEditor1.RangeMin;
			UomEditor1.RangeMax = maxDataSizeChanged ? UomEditor1.CompleteRangeMax :UomEditor1.RangeMax;
			UomEditor1.UpdateRange();
		}

		protected override void Dispose(bool disposing) {
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent() {
			this.txtPointName = new JALBERIO.FX.Displays.UI.Controls.DisplayTextbox();
			this.chkReadOnly = new System.Windows.Forms.CheckBox();
			this.lblAccountLevel = new System.Windows.Forms.Label();
			this.cboAccountLevels = new JALBERIO.FX.Displays.UI.Controls.AccountLevelsComboBox();
			this.label1 = new System.Windows.Forms.Label();
			this.lblInvalidLabel = new System.Windows.Forms.Label();
			this.txtInvalidLabel = new JALBERIO.FX.Displays.UI.Controls.DisplayTextbox();
			this.dataSizeEditor = new JALBERIO.FX.Displays.UI.Controls.DataSizeEditor();
			this.label4 = new System.Windows.Forms.Label();
			this.UomEditor0 = new JALBERIO.FX.Displays.UI.Controls.NumericRepresentationEditor();
			this.UomEditor1 = new JALBERIO.FX.Displays.UI.Controls.NumericRepresentationEditor();
			this.chkShowInvalid = new System.Windows.Forms.CheckBox();
			((System.ComponentModel.ISupportInitialize)(this.errProvider)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataSizeEditor)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.UomEditor0)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.UomEditor1)).BeginInit();
			this.SuspendLayout();
			// 
			// btnOk
			// 
			this.btnOk.Enabled = true;
			this.btnOk.Location = new System.Drawing.Point(254, 450);
			this.btnOk.TabIndex = 11;
			this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(335, 450);
			this.btnCancel.TabIndex = 12;
			// 
			// txtPointName
			// 
			this.txtPointName.CharactersController = null;
			this.txtPointName.EditingControlDataGridView = null;
			this.txtPointName.EditingControlFormattedValue = "";
			this.txtPointName.EditingControlRowIndex = 0;
			this.txtPointName.EditingControlValueChanged = false;
			this.txtPointName.Location = new System.Drawing.Point(16, 26);
			this.txtPointName.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
			this.txtPointName.Name = "txtPointName";
			this.txtPointName.ShowError = true;
			this.txtPointName.Size = new System.Drawing.Size(406, 21);
			this.txtPointName.TabIndex = 1;
			this.txtPointName.TextChanged += new System.EventHandler(this.txtPointName_TextChanged);
			// 
			// chkReadOnly
			// 
			this.chkReadOnly.AutoSize = true;
			this.chkReadOnly.Location = new System.Drawing.Point(254, 70);
			this.chkReadOnly.Name = "chkReadOnly";
			this.chkReadOnly.Size = new System.Drawing.Size(74, 17);
			this.chkReadOnly.TabIndex = 5;
			this.chkReadOnly.Text = "Read only";
			this.chkReadOnly.UseVisualStyleBackColor = true;
			// 
			// lblAccountLevel
			// 
			this.lblAccountLevel.AutoSize = true;
			this.lblAccountLevel.Location = new System.Drawing.Point(13, 50);
			this.lblAccountLevel.Name = "lblAccountLevel";
			this.lblAccountLevel.Size = new System.Drawing.Size(71, 13);
			this.lblAccountLevel.TabIndex = 2;
			this.lblAccountLevel.Text = "&Account level";
			// 
			// cboAccountLevels
			// 
			this.cboAccountLevels.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboAccountLevels.FormattingEnabled = true;
			this.cboAccountLevels.Location = new System.Drawing.Point(15, 68);
			this.cboAccountLevels.Margin = new System.Windows.Forms.Padding(3, 5, 3, 3);
			this.cboAccountLevels.Name = "cboAccountLevels";
			this.cboAccountLevels.Size = new System.Drawing.Size(219, 21);
			this.cboAccountLevels.TabIndex = 3;
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(13, 8);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(61, 13);
			this.label1.TabIndex = 0;
			this.label1.Text = "Point &Name";
			// 
			// lblInvalidLabel
			// 
			this.lblInvalidLabel.AutoSize = true;
			this.lblInvalidLabel.Location = new System.Drawing.Point(13, 121);
			this.lblInvalidLabel.Name = "lblInvalidLabel";
			this.lblInvalidLabel.Size = new System.Drawing.Size(64, 13);
			this.lblInvalidLabel.TabIndex = 7;
			this.lblInvalidLabel.Text = "&Invalid label";
			// 
			// txtInvalidLabel
			// 
			this.txtInvalidLabel.CharactersController = null;
			this.txtInvalidLabel.EditingControlDataGridView = null;
			this.txtInvalidLabel.EditingControlFormattedValue = "";
			this.txtInvalidLabel.EditingControlRowIndex = 0;
			this.txtInvalidLabel.EditingControlValueChanged = false;
			this.txtInvalidLabel.Location = new System.Drawing.Point(16, 138);
			this.txtInvalidLabel.Name = "txtInvalidLabel";
			this.txtInvalidLabel.ShowError = true;
			this.txtInvalidLabel.Size = new System.Drawing.Size(218, 21);
			this.txtInvalidLabel.TabIndex = 8;
			// 
			// dataSizeEditor
			// 
			this.dataSizeEditor.DataSize = 1;
			this.dataSizeEditor.DataSizeColor = System.Drawing.Color.Blue;
			this.dataSizeEditor.Location = new System.Drawing.Point(254, 98);
			this.dataSizeEditor.MaxDataSize = 7;
			this.dataSizeEditor.MaximumSize = new System.Drawing.Size(216, 60);
			this.dataSizeEditor.MinimumSize = new System.Drawing.Size(131, 54);
			this.dataSizeEditor.Name = "dataSizeEditor";
			this.dataSizeEditor.Padding = new System.Windows.Forms.Padding(0, 0, 0, 1);
			this.dataSizeEditor.Size = new System.Drawing.Size(168, 60);
			this.dataSizeEditor.TabIndex = 12;
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.Location = new System.Drawing.Point(251, 99);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(51, 13);
			this.label4.TabIndex = 6;
			this.label4.Text = "Data &size";
			// 
			// UomEditor0
			// 
			this.UomEditor0.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.UomEditor0.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.UomEditor0.IsValidityRangeSelected = false;
			this.UomEditor0.Location = new System.Drawing.Point(16, 175);
			this.UomEditor0.MinimumSize = new System.Drawing.Size(397, 128);
			this.UomEditor0.Name = "UomEditor0";
			this.UomEditor0.Size = new System.Drawing.Size(406, 128);
			this.UomEditor0.TabIndex = 9;
			this.UomEditor0.UnitName = "SI";
			this.UomEditor0.UomLabel = "";
			this.UomEditor0.StatusChanged += new System.EventHandler(this.UomEditor0_StatusChanged);
			this.UomEditor0.ValidityRangeSelected += new System.EventHandler(this.UomEditor_ValidityRangeSelected);
			// 
			// UomEditor1
			// 
			this.UomEditor1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.UomEditor1.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.UomEditor1.IsValidityRangeSelected = false;
			this.UomEditor1.Location = new System.Drawing.Point(16, 309);
			this.UomEditor1.MinimumSize = new System.Drawing.Size(397, 128);
			this.UomEditor1.Name = "UomEditor1";
			this.UomEditor1.Size = new System.Drawing.Size(406, 128);
			this.UomEditor1.TabIndex = 10;
			this.UomEditor1.UnitName = "SI";
			this.UomEditor1.UomLabel = "";
			this.UomEditor1.StatusChanged += new System.EventHandler(this.UomEditor0_StatusChanged);
			this.UomEditor1.ValidityRangeSelected += new System.EventHandler(this.UomEditor_ValidityRangeSelected);
			// 
			// chkShowInvalid
			// 
			this.chkShowInvalid.AutoSize = true;
			this.chkShowInvalid.Location = new System.Drawing.Point(16, 101);
			this.chkShowInvalid.Name = "chkShowInvalid";
			this.chkShowInvalid.Size = new System.Drawing.Size(87, 17);
			this.chkShowInvalid.TabIndex = 4;
			this.chkShowInvalid.Text = "Show &Invalid";
			this.chkShowInvalid.UseVisualStyleBackColor = true;
			// 
			// NumericPointEditor
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.ClientSize = new System.Drawing.Size(441, 485);
			this.Controls.Add(this.chkShowInvalid);
			this.Controls.Add(this.UomEditor1);
			this.Controls.Add(this.UomEditor0);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.dataSizeEditor);
			this.Controls.Add(this.txtInvalidLabel);
			this.Controls.Add(this.lblInvalidLabel);
			this.Controls.Add(this.txtPointName);
			this.Controls.Add(this.chkReadOnly);
			this.Controls.Add(this.lblAccountLevel);
			this.Controls.Add(this.cboAccountLevels);
			this.Controls.Add(this.label1);
			this.DoubleBuffered = true;
			this.Name = "NumericPointEditor";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Edit Numeric Point";
			this.Load += new System.EventHandler(this.NumericPointEditor_Load);
			this.Controls.SetChildIndex(this.btnOk, 0);
			this.Controls.SetChildIndex(this.btnCancel, 0);
			this.Controls.SetChildIndex(this.label1, 0);
			this.Controls.SetChildIndex(this.cboAccountLevels, 0);
			this.Controls.SetChildIndex(this.lblAccountLevel, 0);
			this.Controls.SetChildIndex(this.chkReadOnly, 0);
			this.Controls.SetChildIndex(this.txtPointName, 0);
			this.Controls.SetChildIndex(this.lblInvalidLabel, 0);
			this.Controls.SetChildIndex(this.txtInvalidLabel, 0);
			this.Controls.SetChildIndex(this.dataSizeEditor, 0);
			this.Controls.SetChildIndex(this.label4, 0);
			this.Controls.SetChildIndex(this.UomEditor0, 0);
			this.Controls.SetChildIndex(this.UomEditor1, 0);
			this.Controls.SetChildIndex(this.chkShowInvalid, 0);
			((System.ComponentModel.ISupportInitialize)(this.errProvider)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataSizeEditor)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.UomEditor0)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.UomEditor1)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#region controls

		protected DisplayTextbox txtPointName;
		
		protected CheckBox chkReadOnly;
		private Label lblAccountLevel;

		protected AccountLevelsComboBox cboAccountLevels;

		private Label label1;
		private Label lblInvalidLabel;

		protected DisplayTextbox txtInvalidLabel;
		private DataSizeEditor dataSizeEditor;
		private Label label4;
		private NumericRepresentationEditor UomEditor0;
		private NumericRepresentationEditor UomEditor1;
		protected CheckBox chkShowInvalid;
		#endregion
	}
}
