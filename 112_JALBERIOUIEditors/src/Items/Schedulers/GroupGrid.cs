/*
 * A group-by-day selector: an 8 by 8 grid of check boxes where each row is a group and each column
 * a day slot, with a row of one-letter labels above it. Every box change goes through one handler,
 * which keeps at most one checked row per column and then raises OnGroupGrid_Changed. GridSize
 * shrinks the active rectangle, and all queries scan only up to MaxRowIndex and MaxColIndex. The
 * query methods report on rows and columns: which days are covered, which groups are empty, and
 * whether checks form runs. ManageTheUndefinedDays builds on them to fill uncovered days into the
 * first empty group, or asks the user whether to go on.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
namespace JALBERIO.UI.Editors.Items.Schedulers
{

	internal class GroupGrid : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Indexed [row, column], with a row as a group and a column as a day slot. The constructor
		/// fills it from the designer fields so loops can reach boxes by position. Columns 0 to 6
		/// are the weekday slots, and column 7 is the one the holiday methods read.
		/// </summary>
		private System.Windows.Forms.CheckBox[,] CheckBox_Array = new CheckBox[8,8];
		private System.Windows.Forms.Label label_0;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.CheckBox checkBox_00;
		private System.Windows.Forms.CheckBox checkBox_01;
		private System.Windows.Forms.CheckBox checkBox_02;
		private System.Windows.Forms.CheckBox checkBox_03;
		private System.Windows.Forms.CheckBox checkBox_04;
		private System.Windows.Forms.CheckBox checkBox_05;
		private System.Windows.Forms.CheckBox checkBox_06;
		private System.Windows.Forms.CheckBox checkBox_07;
		private System.Windows.Forms.CheckBox checkBox_15;
		private System.Windows.Forms.CheckBox checkBox_11;
		private System.Windows.Forms.CheckBox checkBox_10;
		private System.Windows.Forms.CheckBox checkBox_16;
		private System.Windows.Forms.CheckBox checkBox_17;
		private System.Windows.Forms.CheckBox checkBox_14;
		private System.Windows.Forms.CheckBox checkBox_12;
		private System.Windows.Forms.CheckBox checkBox_13;
		private System.Windows.Forms.CheckBox checkBox_33;
		private System.Windows.Forms.CheckBox checkBox_35;
		private System.Windows.Forms.CheckBox checkBox_26;
		private System.Windows.Forms.CheckBox checkBox_32;
		private System.Windows.Forms.CheckBox checkBox_25;
		private System.Windows.Forms.CheckBox checkBox_31;
		private System.Windows.Forms.CheckBox checkBox_21;
		private System.Windows.Forms.CheckBox checkBox_20;
		private System.Windows.Forms.CheckBox checkBox_34;
		private System.Windows.Forms.CheckBox checkBox_30;
		private System.Windows.Forms.CheckBox checkBox_27;
		private System.Windows.Forms.CheckBox checkBox_24;
		private System.Windows.Forms.CheckBox checkBox_36;
		private System.Windows.Forms.CheckBox checkBox_22;
		private System.Windows.Forms.CheckBox checkBox_37;
		private System.Windows.Forms.CheckBox checkBox_23;
		private System.Windows.Forms.CheckBox checkBox_47;
		private System.Windows.Forms.CheckBox checkBox_62;
		private System.Windows.Forms.CheckBox checkBox_53;
		private System.Windows.Forms.CheckBox checkBox_63;
		private System.Windows.Forms.CheckBox checkBox_57;
		private System.Windows.Forms.CheckBox checkBox_66;
		private System.Windows.Forms.CheckBox checkBox_72;
		private System.Windows.Forms.CheckBox checkBox_65;
		private System.Windows.Forms.CheckBox checkBox_52;
		private System.Windows.Forms.CheckBox checkBox_43;
		private System.Windows.Forms.CheckBox checkBox_60;
		private System.Windows.Forms.CheckBox checkBox_54;
		private System.Windows.Forms.CheckBox checkBox_42;
		private System.Windows.Forms.CheckBox checkBox_44;
		private System.Windows.Forms.CheckBox checkBox_51;
		private System.Windows.Forms.CheckBox checkBox_40;
		private System.Windows.Forms.CheckBox checkBox_50;
		private System.Windows.Forms.CheckBox checkBox_55;
		private System.Windows.Forms.CheckBox checkBox_67;
		private System.Windows.Forms.CheckBox checkBox_56;
		private System.Windows.Forms.CheckBox checkBox_45;
		private System.Windows.Forms.CheckBox checkBox_71;
		private System.Windows.Forms.CheckBox checkBox_61;
		private System.Windows.Forms.CheckBox checkBox_46;
		private System.Windows.Forms.CheckBox checkBox_70;
		private System.Windows.Forms.CheckBox checkBox_41;
		private System.Windows.Forms.CheckBox checkBox_64;
		private System.Windows.Forms.CheckBox checkBox_73;
		private System.Windows.Forms.CheckBox checkBox_74;
		private System.Windows.Forms.CheckBox checkBox_76;
		private System.Windows.Forms.CheckBox checkBox_77;
		private System.Windows.Forms.CheckBox checkBox_75;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Inclusive upper bounds of the active rows and columns, and every scan in this class
		/// stops at them. GridSize unchecks and disables the boxes beyond them.
		/// </summary>
		private int MaxRowIndex;
		private int MaxColIndex;
		public delegate void GroupGrid_ChangedHandler(object sender);

		/// <summary>
		/// Raised by checkBox_CheckedChanged after every change to any box's checked state. That
		/// includes changes made by code, such as Clear, SetCheckedOnRow, GridSize or the
		/// exclusivity loop, so one click can raise it more than once.
		/// </summary>
		public event GroupGrid_ChangedHandler OnGroupGrid_Changed;

		/// <summary>
		/// The eight texts shown by label_0 to label7, left to right.
		/// </summary>
		string[] pDayLabels = new string[8];

		public GroupGrid()
		{
			// Must run first, because the array assignments below read the check box fields that
			// InitializeComponent creates; before it runs they are null.
			InitializeComponent();
			// Starts with the full 8 by 8 grid active, which GridSize can shrink later.
			MaxRowIndex = 7;
			MaxColIndex = 7;
			CheckBox_Array[0,0] = checkBox_00;
			CheckBox_Array[0,1] = checkBox_01;
			CheckBox_Array[0,2] = checkBox_02;
			CheckBox_Array[0,3] = checkBox_03;
			CheckBox_Array[0,4] = checkBox_04;
			CheckBox_Array[0,5] = checkBox_05;
			CheckBox_Array[0,6] = checkBox_06;
			CheckBox_Array[0,7] = checkBox_07;
			CheckBox_Array[1,0] = checkBox_10;
			CheckBox_Array[1,1] = checkBox_11;
			CheckBox_Array[1,2] = checkBox_12;
			CheckBox_Array[1,3] = checkBox_13;
			CheckBox_Array[1,4] = checkBox_14;
			CheckBox_Array[1,5] = checkBox_15;
			CheckBox_Array[1,6] = checkBox_16;
			CheckBox_Array[1,7] = checkBox_17;
			CheckBox_Array[2,0] = checkBox_20;
			CheckBox_Array[2,1] = checkBox_21;
			CheckBox_Array[2,2] = checkBox_22;
			CheckBox_Array[2,3] = checkBox_23;
			CheckBox_Array[2,4] = checkBox_24;
			CheckBox_Array[2,5] = checkBox_25;
			CheckBox_Array[2,6] = checkBox_26;
			CheckBox_Array[2,7] = checkBox_27;
			CheckBox_Array[3,0] = checkBox_30;
			CheckBox_Array[3,1] = checkBox_31;
			CheckBox_Array[3,2] = checkBox_32;
			CheckBox_Array[3,3] = checkBox_33;
			CheckBox_Array[3,4] = checkBox_34;
			CheckBox_Array[3,5] = checkBox_35;
			CheckBox_Array[3,6] = checkBox_36;
			CheckBox_Array[3,7] = checkBox_37;
			CheckBox_Array[4,0] = checkBox_40;
			CheckBox_Array[4,1] = checkBox_41;
			CheckBox_Array[4,2] = checkBox_42;
			CheckBox_Array[4,3] = checkBox_43;
			CheckBox_Array[4,4] = checkBox_44;
			CheckBox_Array[4,5] = checkBox_45;
			CheckBox_Array[4,6] = checkBox_46;
			CheckBox_Array[4,7] = checkBox_47;
			CheckBox_Array[5,0] = checkBox_50;
			CheckBox_Array[5,1] = checkBox_51;
			CheckBox_Array[5,2] = checkBox_52;
			CheckBox_Array[5,3] = checkBox_53;
			CheckBox_Array[5,4] = checkBox_54;
			CheckBox_Array[5,5] = checkBox_55;
			CheckBox_Array[5,6] = checkBox_56;
			CheckBox_Array[5,7] = checkBox_57;
			CheckBox_Array[6,0] = checkBox_60;
			CheckBox_Array[6,1] = checkBox_61;
			CheckBox_Array[6,2] = checkBox_62;
			CheckBox_Array[6,3] = checkBox_63;
			CheckBox_Array[6,4] = checkBox_64;
			CheckBox_Array[6,5] = checkBox_65;
			CheckBox_Array[6,6] = checkBox_66;
			CheckBox_Array[6,7] = checkBox_67;
			CheckBox_Array[7,0] = checkBox_70;
			CheckBox_Array[7,1] = checkBox_71;
			CheckBox_Array[7,2] = checkBox_72;
			CheckBox_Array[7,3] = checkBox_73;
			CheckBox_Array[7,4] = checkBox_74;
			CheckBox_Array[7,5] = checkBox_75;
			CheckBox_Array[7,6] = checkBox_76;
			CheckBox_Array[7,7] = checkBox_77;
			pDayLabels[0] = "S";
			pDayLabels[1] = "M";
			pDayLabels[2] = "T";
			pDayLabels[3] = "W";
			pDayLabels[4] = "T";
			pDayLabels[5] = "F";
			pDayLabels[6] = "S";
			pDayLabels[7] = "H";

			// Copies pDayLabels onto the labels so the labels and the array start in step.
			label_0.Text = pDayLabels[0];
			label1.Text = pDayLabels[1];
			label2.Text = pDayLabels[2];
			label3.Text = pDayLabels[3];
			label4.Text = pDayLabels[4];
			label5.Text = pDayLabels[5];
			label6.Text = pDayLabels[6];
			label7.Text = pDayLabels[7];
		}

		/// <summary>
		/// Width is the column count and Height the row count. The getter turns the inclusive
		/// bounds back into counts, so bounds of 7 and 7 give 8 by 8.
		/// </summary>
		public System.Drawing.Size GridSize
		{
			get
			{
				return new System.Drawing.Size(MaxColIndex + 1, MaxRowIndex +1);
			}
			set
			{
				MaxRowIndex = value.Height - 1;
				MaxColIndex = value.Width - 1;
				// Follows the designer layout of 16 pixels per column and 20 per row below a
				// 24-pixel label strip. A full 8 by 8 grid gives 128 by 184.
				this.Size = new System.Drawing.Size(value.Width * 16, value.Height * 20 + 24);
				// Rows past the new row bound are disabled and unchecked across all 8 columns, and
				// each uncheck raises the changed event.
				for (int j = MaxRowIndex + 1; j <= 7; j++)
				{
					for (int k = 0; k <= 7; k++)
					{
						CheckBox_Array[j,k].Enabled = false;
						CheckBox_Array[j,k].Checked = false;
					}
				}
				// Does the same for columns past the new column bound, across all 8 rows.
				for (int p = MaxColIndex + 1; p <= 7; p++)
				{
					for (int q = 0; q <= 7; q++)
					{
						CheckBox_Array[q,p].Enabled = false;
						CheckBox_Array[q,p].Checked = false;
					}
				}
				// Re-enables the active rectangle. A Width or Height above 8 makes this loop index
				// past the 8 by 8 array and throw IndexOutOfRangeException, after the size and the
				// earlier loops have already been applied.
				for (int l = 0; l <= MaxRowIndex; l++)
				{
					for (int m = 0; m <= MaxColIndex; m++)
					{
						CheckBox_Array[l,m].Enabled = true;
					}
				}
				for (int n = 0; n <= MaxColIndex; n++)
				{
					for (int o = 0; o <= MaxRowIndex; o++)
					{
						CheckBox_Array[o,n].Enabled = true;
					}
				}
			}
		}

		/// <summary>
		/// The getter returns the live array, so editing its entries does not refresh the labels
		/// until the array is assigned again. The setter needs at least 8 entries; with fewer it
		/// throws partway through, after pDayLabels has already been replaced.
		/// </summary>
		public string[] DayLabels
		{
			get
			{
				return pDayLabels;
			}
			set
			{
				pDayLabels = value;
				label_0.Text = pDayLabels[0];
				label1.Text = pDayLabels[1];
				label2.Text = pDayLabels[2];
				label3.Text = pDayLabels[3];
				label4.Text = pDayLabels[4];
				label5.Text = pDayLabels[5];
				label6.Text = pDayLabels[6];
				label7.Text = pDayLabels[7];
			}
		}

		/// <summary>
		/// components stays null in this class, so the base call does the disposing, which includes
		/// the child controls added in InitializeComponent.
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

		/// <summary>
		/// Places column c at x = 16 * c and row r at y = 24 + 20 * r, with the labels on y = 0.
		/// For example, checkBox_37 sits at (112, 84), which is 16 * 7 and 24 + 20 * 3.
		/// </summary>
		private void InitializeComponent()
		{
			this.label_0 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.label7 = new System.Windows.Forms.Label();
			this.checkBox_00 = new System.Windows.Forms.CheckBox();
			this.checkBox_01 = new System.Windows.Forms.CheckBox();
			this.checkBox_02 = new System.Windows.Forms.CheckBox();
			this.checkBox_03 = new System.Windows.Forms.CheckBox();
			this.checkBox_04 = new System.Windows.Forms.CheckBox();
			this.checkBox_05 = new System.Windows.Forms.CheckBox();
			this.checkBox_06 = new System.Windows.Forms.CheckBox();
			this.checkBox_07 = new System.Windows.Forms.CheckBox();
			this.checkBox_15 = new System.Windows.Forms.CheckBox();
			this.checkBox_11 = new System.Windows.Forms.CheckBox();
			this.checkBox_10 = new System.Windows.Forms.CheckBox();
			this.checkBox_16 = new System.Windows.Forms.CheckBox();
			this.checkBox_17 = new System.Windows.Forms.CheckBox();
			this.checkBox_14 = new System.Windows.Forms.CheckBox();
			this.checkBox_12 = new System.Windows.Forms.CheckBox();
			this.checkBox_13 = new System.Windows.Forms.CheckBox();
			this.checkBox_33 = new System.Windows.Forms.CheckBox();
			this.checkBox_35 = new System.Windows.Forms.CheckBox();
			this.checkBox_26 = new System.Windows.Forms.CheckBox();
			this.checkBox_32 = new System.Windows.Forms.CheckBox();
			this.checkBox_25 = new System.Windows.Forms.CheckBox();
			this.checkBox_31 = new System.Windows.Forms.CheckBox();
			this.checkBox_21 = new System.Windows.Forms.CheckBox();
			this.checkBox_20 = new System.Windows.Forms.CheckBox();
			this.checkBox_34 = new System.Windows.Forms.CheckBox();
			this.checkBox_30 = new System.Windows.Forms.CheckBox();
			this.checkBox_27 = new System.Windows.Forms.CheckBox();
			this.checkBox_24 = new System.Windows.Forms.CheckBox();
			this.checkBox_36 = new System.Windows.Forms.CheckBox();
			this.checkBox_22 = new System.Windows.Forms.CheckBox();
			this.checkBox_37 = new System.Windows.Forms.CheckBox();
			this.checkBox_23 = new System.Windows.Forms.CheckBox();
			this.checkBox_47 = new System.Windows.Forms.CheckBox();
			this.checkBox_62 = new System.Windows.Forms.CheckBox();
			this.checkBox_53 = new System.Windows.Forms.CheckBox();
			this.checkBox_63 = new System.Windows.Forms.CheckBox();
			this.checkBox_73 = new System.Windows.Forms.CheckBox();
			this.checkBox_57 = new System.Windows.Forms.CheckBox();
			this.checkBox_66 = new System.Windows.Forms.CheckBox();
			this.checkBox_72 = new System.Windows.Forms.CheckBox();
			this.checkBox_65 = new System.Windows.Forms.CheckBox();
			this.checkBox_52 = new System.Windows.Forms.CheckBox();
			this.checkBox_43 = new System.Windows.Forms.CheckBox();
			this.checkBox_60 = new System.Windows.Forms.CheckBox();
			this.checkBox_74 = new System.Windows.Forms.CheckBox();
			this.checkBox_54 = new System.Windows.Forms.CheckBox();
			this.checkBox_42 = new System.Windows.Forms.CheckBox();
			this.checkBox_44 = new System.Windows.Forms.CheckBox();
			this.checkBox_76 = new System.Windows.Forms.CheckBox();
			this.checkBox_51 = new System.Windows.Forms.CheckBox();
			this.checkBox_77 = new System.Windows.Forms.CheckBox();
			this.checkBox_40 = new System.Windows.Forms.CheckBox();
			this.checkBox_50 = new System.Windows.Forms.CheckBox();
			this.checkBox_55 = new System.Windows.Forms.CheckBox();
			this.checkBox_67 = new System.Windows.Forms.CheckBox();
			this.checkBox_56 = new System.Windows.Forms.CheckBox();
			this.checkBox_75 = new System.Windows.Forms.CheckBox();
			this.checkBox_45 = new System.Windows.Forms.CheckBox();
			this.checkBox_71 = new System.Windows.Forms.CheckBox();
			this.checkBox_61 = new System.Windows.Forms.CheckBox();
			this.checkBox_46 = new System.Windows.Forms.CheckBox();
			this.checkBox_70 = new System.Windows.Forms.CheckBox();
			this.checkBox_41 = new System.Windows.Forms.CheckBox();
			this.checkBox_64 = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// label_0
			// 
			this.label_0.Font = new System.Drawing.Font("Microsoft Sans Serif", 6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label_0.Location = new System.Drawing.Point(0, 0);
			this.label_0.Name = "label_0";
			this.label_0.Size = new System.Drawing.Size(11, 11);
			this.label_0.TabIndex = 0;
			this.label_0.Text = "S";
			// 
			// label1
			// 
			this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label1.Location = new System.Drawing.Point(16, 0);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(11, 11);
			this.label1.TabIndex = 0;
			this.label1.Text = "M";
			// 
			// label2
			// 
			this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label2.Location = new System.Drawing.Point(32, 0);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(11, 11);
			this.label2.TabIndex = 0;
			this.label2.Text = "T";
			// 
			// label3
			// 
			this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label3.Location = new System.Drawing.Point(48, 0);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(11, 11);
			this.label3.TabIndex = 0;
			this.label3.Text = "W";
			// 
			// label4
			// 
			this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label4.Location = new System.Drawing.Point(64, 0);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(11, 11);
			this.label4.TabIndex = 0;
			this.label4.Text = "T";
			// 
			// label5
			// 
			this.label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label5.Location = new System.Drawing.Point(80, 0);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(11, 11);
			this.label5.TabIndex = 0;
			this.label5.Text = "F";
			// 
			// label6
			// 
			this.label6.Font = new System.Drawing.Font("Microsoft Sans Serif", 6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label6.Location = new System.Drawing.Point(96, 0);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(11, 11);
			this.label6.TabIndex = 0;
			this.label6.Text = "S";
			// 
			// label7
			// 
			this.label7.Font = new System.Drawing.Font("Microsoft Sans Serif", 6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label7.Location = new System.Drawing.Point(112, 0);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(11, 11);
			this.label7.TabIndex = 0;
			this.label7.Text = "H";
			// 
			// checkBox_00
			// 
			this.checkBox_00.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_00.Location = new System.Drawing.Point(0, 24);
			this.checkBox_00.Name = "checkBox_00";
			this.checkBox_00.Size = new System.Drawing.Size(11, 11);
			this.checkBox_00.TabIndex = 1;
			this.checkBox_00.CheckedChanged += new System.EventHandler(this.checkBox_00_CheckedChanged);
			// 
			// checkBox_01
			// 
			this.checkBox_01.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_01.Location = new System.Drawing.Point(16, 24);
			this.checkBox_01.Name = "checkBox_01";
			this.checkBox_01.Size = new System.Drawing.Size(11, 11);
			this.checkBox_01.TabIndex = 1;
			this.checkBox_01.CheckedChanged += new System.EventHandler(this.checkBox_01_CheckedChanged);
			// 
			// checkBox_02
			// 
			this.checkBox_02.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_02.Location = new System.Drawing.Point(32, 24);
			this.checkBox_02.Name = "checkBox_02";
			this.checkBox_02.Size = new System.Drawing.Size(11, 11);
			this.checkBox_02.TabIndex = 1;
			this.checkBox_02.CheckedChanged += new System.EventHandler(this.checkBox_02_CheckedChanged);
			// 
			// checkBox_03
			// 
			this.checkBox_03.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_03.Location = new System.Drawing.Point(48, 24);
			this.checkBox_03.Name = "checkBox_03";
			this.checkBox_03.Size = new System.Drawing.Size(11, 11);
			this.checkBox_03.TabIndex = 1;
			this.checkBox_03.CheckedChanged += new System.EventHandler(this.checkBox_03_CheckedChanged);
			// 
			// checkBox_04
			// 
			this.checkBox_04.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_04.Location = new System.Drawing.Point(64, 24);
			this.checkBox_04.Name = "checkBox_04";
			this.checkBox_04.Size = new System.Drawing.Size(11, 11);
			this.checkBox_04.TabIndex = 1;
			this.checkBox_04.CheckedChanged += new System.EventHandler(this.checkBox_04_CheckedChanged);
			// 
			// checkBox_05
			// 
			this.checkBox_05.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_05.Location = new System.Drawing.Point(80, 24);
			this.checkBox_05.Name = "checkBox_05";
			this.checkBox_05.Size = new System.Drawing.Size(11, 11);
			this.checkBox_05.TabIndex = 1;
			this.checkBox_05.CheckedChanged += new System.EventHandler(this.checkBox05_CheckedChanged);
			// 
			// checkBox_06
			// 
			this.checkBox_06.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_06.Location = new System.Drawing.Point(96, 24);
			this.checkBox_06.Name = "checkBox_06";
			this.checkBox_06.Size = new System.Drawing.Size(11, 11);
			this.checkBox_06.TabIndex = 1;
			this.checkBox_06.CheckedChanged += new System.EventHandler(this.checkBox_06_CheckedChanged);
			// 
			// checkBox_07
			// 
			this.checkBox_07.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_07.Location = new System.Drawing.Point(112, 24);
			this.checkBox_07.Name = "checkBox_07";
			this.checkBox_07.Size = new System.Drawing.Size(11, 11);
			this.checkBox_07.TabIndex = 1;
			this.checkBox_07.CheckedChanged += new System.EventHandler(this.checkBox_07_CheckedChanged);
			// 
			// checkBox_15
			// 
			this.checkBox_15.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_15.Location = new System.Drawing.Point(80, 44);
			this.checkBox_15.Name = "checkBox_15";
			this.checkBox_15.Size = new System.Drawing.Size(11, 11);
			this.checkBox_15.TabIndex = 1;
			this.checkBox_15.CheckedChanged += new System.EventHandler(this.checkBox_15_CheckedChanged);
			// 
			// checkBox_11
			// 
			this.checkBox_11.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_11.Location = new System.Drawing.Point(16, 44);
			this.checkBox_11.Name = "checkBox_11";
			this.checkBox_11.Size = new System.Drawing.Size(11, 11);
			this.checkBox_11.TabIndex = 1;
			this.checkBox_11.CheckedChanged += new System.EventHandler(this.checkBox_11_CheckedChanged);
			// 
			// checkBox_10
			// 
			this.checkBox_10.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_10.Location = new System.Drawing.Point(0, 44);
			this.checkBox_10.Name = "checkBox_10";
			this.checkBox_10.Size = new System.Drawing.Size(11, 11);
			this.checkBox_10.TabIndex = 1;
			this.checkBox_10.CheckedChanged += new System.EventHandler(this.checkBox_10_CheckedChanged);
			// 
			// checkBox_16
			// 
			this.checkBox_16.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_16.Location = new System.Drawing.Point(96, 44);
			this.checkBox_16.Name = "checkBox_16";
			this.checkBox_16.Size = new System.Drawing.Size(11, 11);
			this.checkBox_16.TabIndex = 1;
			this.checkBox_16.CheckedChanged += new System.EventHandler(this.checkBox_16_CheckedChanged);
			// 
			// checkBox_17
			// 
			this.checkBox_17.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_17.Location = new System.Drawing.Point(112, 44);
			this.checkBox_17.Name = "checkBox_17";
			this.checkBox_17.Size = new System.Drawing.Size(11, 11);
			this.checkBox_17.TabIndex = 1;
			this.checkBox_17.CheckedChanged += new System.EventHandler(this.checkBox_17_CheckedChanged);
			// 
			// checkBox_14
			// 
			this.checkBox_14.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_14.Location = new System.Drawing.Point(64, 44);
			this.checkBox_14.Name = "checkBox_14";
			this.checkBox_14.Size = new System.Drawing.Size(11, 11);
			this.checkBox_14.TabIndex = 1;
			this.checkBox_14.CheckedChanged += new System.EventHandler(this.checkBox_14_CheckedChanged);
			// 
			// checkBox_12
			// 
			this.checkBox_12.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_12.Location = new System.Drawing.Point(32, 44);
			this.checkBox_12.Name = "checkBox_12";
			this.checkBox_12.Size = new System.Drawing.Size(11, 11);
			this.checkBox_12.TabIndex = 1;
			this.checkBox_12.CheckedChanged += new System.EventHandler(this.checkBox_12_CheckedChanged);
			// 
			// checkBox_13
			// 
			this.checkBox_13.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_13.Location = new System.Drawing.Point(48, 44);
			this.checkBox_13.Name = "checkBox_13";
			this.checkBox_13.Size = new System.Drawing.Size(11, 11);
			this.checkBox_13.TabIndex = 1;
			this.checkBox_13.CheckedChanged += new System.EventHandler(this.checkBox_13_CheckedChanged);
			// 
			// checkBox_33
			// 
			this.checkBox_33.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_33.Location = new System.Drawing.Point(48, 84);
			this.checkBox_33.Name = "checkBox_33";
			this.checkBox_33.Size = new System.Drawing.Size(11, 11);
			this.checkBox_33.TabIndex = 1;
			this.checkBox_33.CheckedChanged += new System.EventHandler(this.checkBox_33_CheckedChanged);
			// 
			// checkBox_35
			// 
			this.checkBox_35.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_35.Location = new System.Drawing.Point(80, 84);
			this.checkBox_35.Name = "checkBox_35";
			this.checkBox_35.Size = new System.Drawing.Size(11, 11);
			this.checkBox_35.TabIndex = 1;
			this.checkBox_35.CheckedChanged += new System.EventHandler(this.checkBox_35_CheckedChanged);
			// 
			// checkBox_26
			// 
			this.checkBox_26.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_26.Location = new System.Drawing.Point(96, 64);
			this.checkBox_26.Name = "checkBox_26";
			this.checkBox_26.Size = new System.Drawing.Size(11, 11);
			this.checkBox_26.TabIndex = 1;
			this.checkBox_26.CheckedChanged += new System.EventHandler(this.checkBox_26_CheckedChanged);
			// 
			// checkBox_32
			// 
			this.checkBox_32.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_32.Location = new System.Drawing.Point(32, 84);
			this.checkBox_32.Name = "checkBox_32";
			this.checkBox_32.Size = new System.Drawing.Size(11, 11);
			this.checkBox_32.TabIndex = 1;
			this.checkBox_32.CheckedChanged += new System.EventHandler(this.checkBox_32_CheckedChanged);
			// 
			// checkBox_25
			// 
			this.checkBox_25.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_25.Location = new System.Drawing.Point(80, 64);
			this.checkBox_25.Name = "checkBox_25";
			this.checkBox_25.Size = new System.Drawing.Size(11, 11);
			this.checkBox_25.TabIndex = 1;
			this.checkBox_25.CheckedChanged += new System.EventHandler(this.checkBox_25_CheckedChanged);
			// 
			// checkBox_31
			// 
			this.checkBox_31.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_31.Location = new System.Drawing.Point(16, 84);
			this.checkBox_31.Name = "checkBox_31";
			this.checkBox_31.Size = new System.Drawing.Size(11, 11);
			this.checkBox_31.TabIndex = 1;
			this.checkBox_31.CheckedChanged += new System.EventHandler(this.checkBox_31_CheckedChanged);
			// 
			// checkBox_21
			// 
			this.checkBox_21.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_21.Location = new System.Drawing.Point(16, 64);
			this.checkBox_21.Name = "checkBox_21";
			this.checkBox_21.Size = new System.Drawing.Size(11, 11);
			this.checkBox_21.TabIndex = 1;
			this.checkBox_21.CheckedChanged += new System.EventHandler(this.checkBox_21_CheckedChanged);
			// 
			// checkBox_20
			// 
			this.checkBox_20.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_20.Location = new System.Drawing.Point(0, 64);
			this.checkBox_20.Name = "checkBox_20";
			this.checkBox_20.Size = new System.Drawing.Size(11, 11);
			this.checkBox_20.TabIndex = 1;
			this.checkBox_20.CheckedChanged += new System.EventHandler(this.checkBox_20_CheckedChanged);
			// 
			// checkBox_34
			// 
			this.checkBox_34.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_34.Location = new System.Drawing.Point(64, 84);
			this.checkBox_34.Name = "checkBox_34";
			this.checkBox_34.Size = new System.Drawing.Size(11, 11);
			this.checkBox_34.TabIndex = 1;
			this.checkBox_34.CheckedChanged += new System.EventHandler(this.checkBox_34_CheckedChanged);
			// 
			// checkBox_30
			// 
			this.checkBox_30.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_30.Location = new System.Drawing.Point(0, 84);
			this.checkBox_30.Name = "checkBox_30";
			this.checkBox_30.Size = new System.Drawing.Size(11, 11);
			this.checkBox_30.TabIndex = 1;
			this.checkBox_30.CheckedChanged += new System.EventHandler(this.checkBox_30_CheckedChanged);
			// 
			// checkBox_27
			// 
			this.checkBox_27.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_27.Location = new System.Drawing.Point(112, 64);
			this.checkBox_27.Name = "checkBox_27";
			this.checkBox_27.Size = new System.Drawing.Size(11, 11);
			this.checkBox_27.TabIndex = 1;
			this.checkBox_27.CheckedChanged += new System.EventHandler(this.checkBox_27_CheckedChanged);
			// 
			// checkBox_24
			// 
			this.checkBox_24.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_24.Location = new System.Drawing.Point(64, 64);
			this.checkBox_24.Name = "checkBox_24";
			this.checkBox_24.Size = new System.Drawing.Size(11, 11);
			this.checkBox_24.TabIndex = 1;
			this.checkBox_24.CheckedChanged += new System.EventHandler(this.checkBox_24_CheckedChanged);
			// 
			// checkBox_36
			// 
			this.checkBox_36.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_36.Location = new System.Drawing.Point(96, 84);
			this.checkBox_36.Name = "checkBox_36";
			this.checkBox_36.Size = new System.Drawing.Size(11, 11);
			this.checkBox_36.TabIndex = 1;
			this.checkBox_36.CheckedChanged += new System.EventHandler(this.checkBox_36_CheckedChanged);
			// 
			// checkBox_22
			// 
			this.checkBox_22.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_22.Location = new System.Drawing.Point(32, 64);
			this.checkBox_22.Name = "checkBox_22";
			this.checkBox_22.Size = new System.Drawing.Size(11, 11);
			this.checkBox_22.TabIndex = 1;
			this.checkBox_22.CheckedChanged += new System.EventHandler(this.checkBox_22_CheckedChanged);
			// 
			// checkBox_37
			// 
			this.checkBox_37.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_37.Location = new System.Drawing.Point(112, 84);
			this.checkBox_37.Name = "checkBox_37";
			this.checkBox_37.Size = new System.Drawing.Size(11, 11);
			this.checkBox_37.TabIndex = 1;
			this.checkBox_37.CheckedChanged += new System.EventHandler(this.checkBox_37_CheckedChanged);
			// 
			// checkBox_23
			// 
			this.checkBox_23.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_23.Location = new System.Drawing.Point(48, 64);
			this.checkBox_23.Name = "checkBox_23";
			this.checkBox_23.Size = new System.Drawing.Size(11, 11);
			this.checkBox_23.TabIndex = 1;
			this.checkBox_23.CheckedChanged += new System.EventHandler(this.checkBox_23_CheckedChanged);
			// 
			// checkBox_47
			// 
			this.checkBox_47.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_47.Location = new System.Drawing.Point(112, 104);
			this.checkBox_47.Name = "checkBox_47";
			this.checkBox_47.Size = new System.Drawing.Size(11, 11);
			this.checkBox_47.TabIndex = 1;
			this.checkBox_47.CheckedChanged += new System.EventHandler(this.checkBox_47_CheckedChanged);
			// 
			// checkBox_62
			// 
			this.checkBox_62.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_62.Location = new System.Drawing.Point(32, 144);
			this.checkBox_62.Name = "checkBox_62";
			this.checkBox_62.Size = new System.Drawing.Size(11, 11);
			this.checkBox_62.TabIndex = 1;
			this.checkBox_62.CheckedChanged += new System.EventHandler(this.checkBox_62_CheckedChanged);
			// 
			// checkBox_53
			// 
			this.checkBox_53.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_53.Location = new System.Drawing.Point(48, 124);
			this.checkBox_53.Name = "checkBox_53";
			this.checkBox_53.Size = new System.Drawing.Size(11, 11);
			this.checkBox_53.TabIndex = 1;
			this.checkBox_53.CheckedChanged += new System.EventHandler(this.checkBox_53_CheckedChanged);
			// 
			// checkBox_63
			// 
			this.checkBox_63.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_63.Location = new System.Drawing.Point(48, 144);
			this.checkBox_63.Name = "checkBox_63";
			this.checkBox_63.Size = new System.Drawing.Size(11, 11);
			this.checkBox_63.TabIndex = 1;
			this.checkBox_63.CheckedChanged += new System.EventHandler(this.checkBox_63_CheckedChanged);
			// 
			// checkBox_73
			// 
			this.checkBox_73.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_73.Location = new System.Drawing.Point(48, 164);
			this.checkBox_73.Name = "checkBox_73";
			this.checkBox_73.Size = new System.Drawing.Size(11, 11);
			this.checkBox_73.TabIndex = 1;
			this.checkBox_73.CheckedChanged += new System.EventHandler(this.checkBox_73_CheckedChanged);
			// 
			// checkBox_57
			// 
			this.checkBox_57.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_57.Location = new System.Drawing.Point(112, 124);
			this.checkBox_57.Name = "checkBox_57";
			this.checkBox_57.Size = new System.Drawing.Size(11, 11);
			this.checkBox_57.TabIndex = 1;
			this.checkBox_57.CheckedChanged += new System.EventHandler(this.checkBox_57_CheckedChanged);
			// 
			// checkBox_66
			// 
			this.checkBox_66.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_66.Location = new System.Drawing.Point(96, 144);
			this.checkBox_66.Name = "checkBox_66";
			this.checkBox_66.Size = new System.Drawing.Size(11, 11);
			this.checkBox_66.TabIndex = 1;
			this.checkBox_66.CheckedChanged += new System.EventHandler(this.checkBox_66_CheckedChanged);
			// 
			// checkBox_72
			// 
			this.checkBox_72.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_72.Location = new System.Drawing.Point(32, 164);
			this.checkBox_72.Name = "checkBox_72";
			this.checkBox_72.Size = new System.Drawing.Size(11, 11);
			this.checkBox_72.TabIndex = 1;
			this.checkBox_72.CheckedChanged += new System.EventHandler(this.checkBox_72_CheckedChanged);
			// 
			// checkBox_65
			// 
			this.checkBox_65.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_65.Location = new System.Drawing.Point(80, 144);
			this.checkBox_65.Name = "checkBox_65";
			this.checkBox_65.Size = new System.Drawing.Size(11, 11);
			this.checkBox_65.TabIndex = 1;
			this.checkBox_65.CheckedChanged += new System.EventHandler(this.checkBox_65_CheckedChanged);
			// 
			// checkBox_52
			// 
			this.checkBox_52.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_52.Location = new System.Drawing.Point(32, 124);
			this.checkBox_52.Name = "checkBox_52";
			this.checkBox_52.Size = new System.Drawing.Size(11, 11);
			this.checkBox_52.TabIndex = 1;
			this.checkBox_52.CheckedChanged += new System.EventHandler(this.checkBox_52_CheckedChanged);
			// 
			// checkBox_43
			// 
			this.checkBox_43.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_43.Location = new System.Drawing.Point(48, 104);
			this.checkBox_43.Name = "checkBox_43";
			this.checkBox_43.Size = new System.Drawing.Size(11, 11);
			this.checkBox_43.TabIndex = 1;
			this.checkBox_43.CheckedChanged += new System.EventHandler(this.checkBox_43_CheckedChanged);
			// 
			// checkBox_60
			// 
			this.checkBox_60.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_60.Location = new System.Drawing.Point(0, 144);
			this.checkBox_60.Name = "checkBox_60";
			this.checkBox_60.Size = new System.Drawing.Size(11, 11);
			this.checkBox_60.TabIndex = 1;
			this.checkBox_60.CheckedChanged += new System.EventHandler(this.checkBox_60_CheckedChanged);
			// 
			// checkBox_74
			// 
			this.checkBox_74.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_74.Location = new System.Drawing.Point(64, 164);
			this.checkBox_74.Name = "checkBox_74";
			this.checkBox_74.Size = new System.Drawing.Size(11, 11);
			this.checkBox_74.TabIndex = 1;
			this.checkBox_74.CheckedChanged += new System.EventHandler(this.checkBox_74_CheckedChanged);
			// 
			// checkBox_54
			// 
			this.checkBox_54.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_54.Location = new System.Drawing.Point(64, 124);
			this.checkBox_54.Name = "checkBox_54";
			this.checkBox_54.Size = new System.Drawing.Size(11, 11);
			this.checkBox_54.TabIndex = 1;
			this.checkBox_54.CheckedChanged += new System.EventHandler(this.checkBox_54_CheckedChanged);
			// 
			// checkBox_42
			// 
			this.checkBox_42.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_42.Location = new System.Drawing.Point(32, 104);
			this.checkBox_42.Name = "checkBox_42";
			this.checkBox_42.Size = new System.Drawing.Size(11, 11);
			this.checkBox_42.TabIndex = 1;
			this.checkBox_42.CheckedChanged += new System.EventHandler(this.checkBox_42_CheckedChanged);
			// 
			// checkBox_44
			// 
			this.checkBox_44.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_44.Location = new System.Drawing.Point(64, 104);
			this.checkBox_44.Name = "checkBox_44";
			this.checkBox_44.Size = new System.Drawing.Size(11, 11);
			this.checkBox_44.TabIndex = 1;
			this.checkBox_44.CheckedChanged += new System.EventHandler(this.checkBox_44_CheckedChanged);
			// 
			// checkBox_76
			// 
			this.checkBox_76.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_76.Location = new System.Drawing.Point(96, 164);
			this.checkBox_76.Name = "checkBox_76";
			this.checkBox_76.Size = new System.Drawing.Size(11, 11);
			this.checkBox_76.TabIndex = 1;
			this.checkBox_76.CheckedChanged += new System.EventHandler(this.checkBox_76_CheckedChanged);
			// 
			// checkBox_51
			// 
			this.checkBox_51.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_51.Location = new System.Drawing.Point(16, 124);
			this.checkBox_51.Name = "checkBox_51";
			this.checkBox_51.Size = new System.Drawing.Size(11, 11);
			this.checkBox_51.TabIndex = 1;
			this.checkBox_51.CheckedChanged += new System.EventHandler(this.checkBox_51_CheckedChanged);
			// 
			// checkBox_77
			// 
			this.checkBox_77.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_77.Location = new System.Drawing.Point(112, 164);
			this.checkBox_77.Name = "checkBox_77";
			this.checkBox_77.Size = new System.Drawing.Size(11, 11);
			this.checkBox_77.TabIndex = 1;
			this.checkBox_77.CheckedChanged += new System.EventHandler(this.checkBox_77_CheckedChanged);
			// 
			// checkBox_40
			// 
			this.checkBox_40.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_40.Location = new System.Drawing.Point(0, 104);
			this.checkBox_40.Name = "checkBox_40";
			this.checkBox_40.Size = new System.Drawing.Size(11, 11);
			this.checkBox_40.TabIndex = 1;
			this.checkBox_40.CheckedChanged += new System.EventHandler(this.checkBox_40_CheckedChanged);
			// 
			// checkBox_50
			// 
			this.checkBox_50.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_50.Location = new System.Drawing.Point(0, 124);
			this.checkBox_50.Name = "checkBox_50";
			this.checkBox_50.Size = new System.Drawing.Size(11, 11);
			this.checkBox_50.TabIndex = 1;
			this.checkBox_50.CheckedChanged += new System.EventHandler(this.checkBox_50_CheckedChanged);
			// 
			// checkBox_55
			// 
			this.checkBox_55.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_55.Location = new System.Drawing.Point(80, 124);
			this.checkBox_55.Name = "checkBox_55";
			this.checkBox_55.Size = new System.Drawing.Size(11, 11);
			this.checkBox_55.TabIndex = 1;
			this.checkBox_55.CheckedChanged += new System.EventHandler(this.checkBox_55_CheckedChanged);
			// 
			// checkBox_67
			// 
			this.checkBox_67.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_67.Location = new System.Drawing.Point(112, 144);
			this.checkBox_67.Name = "checkBox_67";
			this.checkBox_67.Size = new System.Drawing.Size(11, 11);
			this.checkBox_67.TabIndex = 1;
			this.checkBox_67.CheckedChanged += new System.EventHandler(this.checkBox_67_CheckedChanged);
			// 
			// checkBox_56
			// 
			this.checkBox_56.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_56.Location = new System.Drawing.Point(96, 124);
			this.checkBox_56.Name = "checkBox_56";
			this.checkBox_56.Size = new System.Drawing.Size(11, 11);
			this.checkBox_56.TabIndex = 1;
			this.checkBox_56.CheckedChanged += new System.EventHandler(this.checkBox_56_CheckedChanged);
			// 
			// checkBox_75
			// 
			this.checkBox_75.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_75.Location = new System.Drawing.Point(80, 164);
			this.checkBox_75.Name = "checkBox_75";
			this.checkBox_75.Size = new System.Drawing.Size(11, 11);
			this.checkBox_75.TabIndex = 1;
			this.checkBox_75.CheckedChanged += new System.EventHandler(this.checkBox_75_CheckedChanged);
			// 
			// checkBox_45
			// 
			this.checkBox_45.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_45.Location = new System.Drawing.Point(80, 104);
			this.checkBox_45.Name = "checkBox_45";
			this.checkBox_45.Size = new System.Drawing.Size(11, 11);
			this.checkBox_45.TabIndex = 1;
			this.checkBox_45.CheckedChanged += new System.EventHandler(this.checkBox_45_CheckedChanged);
			// 
			// checkBox_71
			// 
			this.checkBox_71.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_71.Location = new System.Drawing.Point(16, 164);
			this.checkBox_71.Name = "checkBox_71";
			this.checkBox_71.Size = new System.Drawing.Size(11, 11);
			this.checkBox_71.TabIndex = 1;
			this.checkBox_71.CheckedChanged += new System.EventHandler(this.checkBox_71_CheckedChanged);
			// 
			// checkBox_61
			// 
			this.checkBox_61.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_61.Location = new System.Drawing.Point(16, 144);
			this.checkBox_61.Name = "checkBox_61";
			this.checkBox_61.Size = new System.Drawing.Size(11, 11);
			this.checkBox_61.TabIndex = 1;
			this.checkBox_61.CheckedChanged += new System.EventHandler(this.checkBox_61_CheckedChanged);
			// 
			// checkBox_46
			// 
			this.checkBox_46.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_46.Location = new System.Drawing.Point(96, 104);
			this.checkBox_46.Name = "checkBox_46";
			this.checkBox_46.Size = new System.Drawing.Size(11, 11);
			this.checkBox_46.TabIndex = 1;
			this.checkBox_46.CheckedChanged += new System.EventHandler(this.checkBox_46_CheckedChanged);
			// 
			// checkBox_70
			// 
			this.checkBox_70.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_70.Location = new System.Drawing.Point(0, 164);
			this.checkBox_70.Name = "checkBox_70";
			this.checkBox_70.Size = new System.Drawing.Size(11, 11);
			this.checkBox_70.TabIndex = 1;
			this.checkBox_70.CheckedChanged += new System.EventHandler(this.checkBox_70_CheckedChanged);
			// 
			// checkBox_41
			// 
			this.checkBox_41.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_41.Location = new System.Drawing.Point(16, 104);
			this.checkBox_41.Name = "checkBox_41";
			this.checkBox_41.Size = new System.Drawing.Size(11, 11);
			this.checkBox_41.TabIndex = 1;
			this.checkBox_41.CheckedChanged += new System.EventHandler(this.checkBox_41_CheckedChanged);
			// 
			// checkBox_64
			// 
			this.checkBox_64.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.checkBox_64.Location = new System.Drawing.Point(64, 144);
			this.checkBox_64.Name = "checkBox_64";
			this.checkBox_64.Size = new System.Drawing.Size(11, 11);
			this.checkBox_64.TabIndex = 1;
			this.checkBox_64.CheckedChanged += new System.EventHandler(this.checkBox_64_CheckedChanged);
			// 
			// GroupGrid
			// 
			this.Controls.Add(this.label_0);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label4);
			this.Controls.Add(this.label5);
			this.Controls.Add(this.label6);
			this.Controls.Add(this.label7);
			this.Controls.Add(this.checkBox_00);
			this.Controls.Add(this.checkBox_01);
			this.Controls.Add(this.checkBox_02);
			this.Controls.Add(this.checkBox_03);
			this.Controls.Add(this.checkBox_04);
			this.Controls.Add(this.checkBox_05);
			this.Controls.Add(this.checkBox_06);
			this.Controls.Add(this.checkBox_07);
			this.Controls.Add(this.checkBox_15);
			this.Controls.Add(this.checkBox_11);
			this.Controls.Add(this.checkBox_10);
			this.Controls.Add(this.checkBox_16);
			this.Controls.Add(this.checkBox_17);
			this.Controls.Add(this.checkBox_14);
			this.Controls.Add(this.checkBox_12);
			this.Controls.Add(this.checkBox_13);
			this.Controls.Add(this.checkBox_33);
			this.Controls.Add(this.checkBox_35);
			this.Controls.Add(this.checkBox_26);
			this.Controls.Add(this.checkBox_32);
			this.Controls.Add(this.checkBox_25);
			this.Controls.Add(this.checkBox_31);
			this.Controls.Add(this.checkBox_21);
			this.Controls.Add(this.checkBox_20);
			this.Controls.Add(this.checkBox_34);
			this.Controls.Add(this.checkBox_30);
			this.Controls.Add(this.checkBox_27);
			this.Controls.Add(this.checkBox_24);
			this.Controls.Add(this.checkBox_36);
			this.Controls.Add(this.checkBox_22);
			this.Controls.Add(this.checkBox_37);
			this.Controls.Add(this.checkBox_23);
			this.Controls.Add(this.checkBox_47);
			this.Controls.Add(this.checkBox_62);
			this.Controls.Add(this.checkBox_53);
			this.Controls.Add(this.checkBox_63);
			this.Controls.Add(this.checkBox_73);
			this.Controls.Add(this.checkBox_57);
			this.Controls.Add(this.checkBox_66);
			this.Controls.Add(this.checkBox_72);
			this.Controls.Add(this.checkBox_65);
			this.Controls.Add(this.checkBox_52);
			this.Controls.Add(this.checkBox_43);
			this.Controls.Add(this.checkBox_60);
			this.Controls.Add(this.checkBox_74);
			this.Controls.Add(this.checkBox_54);
			this.Controls.Add(this.checkBox_42);
			this.Controls.Add(this.checkBox_44);
			this.Controls.Add(this.checkBox_76);
			this.Controls.Add(this.checkBox_51);
			this.Controls.Add(this.checkBox_77);
			this.Controls.Add(this.checkBox_40);
			this.Controls.Add(this.checkBox_50);
			this.Controls.Add(this.checkBox_55);
			this.Controls.Add(this.checkBox_67);
			this.Controls.Add(this.checkBox_56);
			this.Controls.Add(this.checkBox_75);
			this.Controls.Add(this.checkBox_45);
			this.Controls.Add(this.checkBox_71);
			this.Controls.Add(this.checkBox_61);
			this.Controls.Add(this.checkBox_46);
			this.Controls.Add(this.checkBox_70);
			this.Controls.Add(this.checkBox_41);
			this.Controls.Add(this.checkBox_64);
			this.Name = "GroupGrid";
			this.Size = new System.Drawing.Size(192, 208);
			this.ResumeLayout(false);

		}

		/// <summary>
		/// True only when the row's checked boxes form one unbroken run. It counts all checks,
		/// finds the first checked column, and then measures the run that starts there.
		/// </summary>
		public bool IsGroupContiguous(int gr)
		{
			int cheked = CountofCheckedOnRow(gr);
			int j = 0;
			int i = 0;
			for(i = 0;i <= MaxColIndex;i++)
			{
				if(CheckBox_Array[gr,i].Checked)
				{
					break;
				}
			}
			// With nothing checked, i ends at MaxColIndex + 1. When the first check is in the last
			// active column, i equals MaxColIndex. Both cases return false.
			if(i >= (MaxColIndex))
			{
				return false;
			}
			for(j = 0;j + i <= MaxColIndex;j++)
			{
				if(CheckBox_Array[gr,j + i].Checked != true)
				{
					break;
				}
			}
			// Checks at 1, 2 and 3 give a total of 3 and a run of 3, so the result is true. Checks
			// at 1 and 3 give a total of 2 and a run of 1, so the result is false.
			return j == cheked;
		}

		/// <summary>
		/// Reads column 7 directly, whatever MaxColIndex is.
		/// </summary>
		public bool isHolidaySelected(int gr)
		{
			return CheckBox_Array[gr,7].Checked;
		}

		/// <summary>
		/// Setting true goes through the exclusivity handler, so it also unchecks column 7 in every
		/// other active row.
		/// </summary>
		public void SetHoliday(int group,bool value)
		{
			CheckBox_Array[group,7].Checked = value;
		}

		/// <summary>
		/// True when GetUndefinedDays is empty; the last active column is never among the days it
		/// requires.
		/// </summary>
		public bool IsAllDaysSelected()
		{
			return GetUndefinedDays().Count == 0;
		}

		/// <summary>
		/// Sets the eight diagonal fields directly, whatever GridSize is. Their columns are all
		/// distinct, so the per-column exclusivity unchecks none of them.
		/// </summary>
		public void CheckDiag()
		{
			Clear();
			checkBox_00.Checked = true;
			checkBox_11.Checked = true;
			checkBox_22.Checked = true;
			checkBox_33.Checked = true;
			checkBox_44.Checked = true;
			checkBox_55.Checked = true;
			checkBox_66.Checked = true;
			checkBox_77.Checked = true;
			return;
		}

		/// <summary>
		/// Counts only columns 0 to MaxColIndex.
		/// </summary>
		public int CountofCheckedOnRow(int row)
		{
			int c = 0;
			for(int i = 0;i <= MaxColIndex;i++)
			{
				if(CheckBox_Array[row,i].Checked)
				{
					c++;
				}
			}
			return c;
		}

		/// <summary>
		/// Holidays exist only when all 8 columns are enabled. Rows are scanned from 0 to
		/// MaxRowIndex.
		/// </summary>
		public bool IsHolidaySelected()
		{
			if(MaxColIndex < 7)
			{
				return false;
			}
			for(int i = 0;i <= MaxRowIndex;i++)
			{
				if(CheckBox_Array[i,7].Checked)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Highest checked weekday column, with column 7 excluded, or -1 when none is checked. Rows
		/// are scanned from 0 to MaxRowIndex.
		/// </summary>
		public int LastDefinedDay()
		{
			int r = -1;
			for(int i = 0;i <= MaxRowIndex;i++)
			{
				for(int j = 0;j <= MaxColIndex;j++)
				{
					// The test j < 7 keeps column 7 out even when it is the highest checked
					// column. For example, checks at columns 2, 5 and 7 give 5.
					if((CheckBox_Array[i,j].Checked) && ((j > r) && (j < 7)))
					{
						r = j;
					}
				}
			}
			return r;
		}

		/// <summary>
		/// Compares the last checked column of gr1 with the first checked column of gr2.
		/// </summary>
		public bool AreGroupContiguous(int gr1,int gr2)
		{
			int lastday = -1;
			// 10 is above any lastday + 1, which is at most 8, so an empty gr2 always gives false.
			// An empty gr1 leaves lastday at -1, so the result is true only when gr2 starts at
			// column 0.
			int firstday = 10;
			for(int i = 0;i <= MaxColIndex;i++)
			{
				if(CheckBox_Array[gr1,i].Checked)
				{
					lastday = i;
				}
			}
			for(int j = 0;j <= MaxColIndex;j++)
			{
				if(CheckBox_Array[gr2,j].Checked)
				{
					firstday = j;
					break;
				}
			}
			// If gr1 checks columns 0 to 2 and gr2 checks 3 and 4, then lastday is 2 and firstday
			// is 3, so the result is true.
			return (firstday == lastday + 1);
		}

		/// <summary>
		/// Returns the active rows with no checked box in the active columns, in ascending order.
		/// ManageTheUndefinedDays uses the first one.
		/// </summary>
		public System.Collections.ArrayList GetFreeGroups()
		{
			ArrayList list = new ArrayList();
			for(int i = 0;i <= MaxRowIndex;i++)
			{
				if(IndexOfCheckedOnRow(i).Count == 0)
				{
					list.Add(i);
				}
			}
			return list;
		}

		public System.Collections.ArrayList GetUndefinedDays()
		{
			ArrayList undays = new ArrayList();
			// Seeds the list with columns 0 to MaxColIndex - 1, leaving out the last active
			// column. With all 8 columns this is 0 to 6, so column 7 is never reported.
			for(int c = 0;c < MaxColIndex;c++)
			{
				undays.Add(c);
			}
			for(int i = 0;i <= MaxRowIndex;i++)
			{
				for(int j = 0;j <= MaxColIndex;j++)
				{
					if(CheckBox_Array[i,j].Checked)
					{
						if(undays.Contains(j))
						{
							undays.Remove(j);
						}
					}
				}
			}
			return undays;
		}

		/// <summary>
		/// Keeps only the uncovered columns below LastDefinedDay. If extra is set, it also adds the
		/// column just after LastDefinedDay. Example: with checks at 0, 1 and 4, the uncovered
		/// columns are 2, 3, 5 and 6, and lastday is 4, so the result is 2 and 3, plus 5 when extra
		/// is true.
		/// </summary>
		public System.Collections.ArrayList GetDaysToForce(bool extra)
		{
			ArrayList undays = GetUndefinedDays();
			ArrayList daystoforce = new ArrayList();
			int lastday = LastDefinedDay();
			for(int i = 0;i < undays.Count;i++)
			{
				if((int)undays[i] < lastday)
				{
					daystoforce.Add(undays[i]);
				}
			}
			// lastday < 6 keeps the added day within columns 0 to 6. With nothing checked, lastday
			// is -1 and the added day is column 0.
			if((extra == true) && (lastday < 6))
			{
				daystoforce.Add(lastday + 1);
			}
			return daystoforce;
		}

		/// <summary>
		/// Returns the checked column indexes in ascending order, limited to the active columns.
		/// </summary>
		public System.Collections.ArrayList IndexOfCheckedOnRow(int row)
		{
			ArrayList _IndexArray = new ArrayList();
			for(int i = 0;i <= MaxColIndex;i++)
			{
				if(CheckBox_Array[row,i].Checked)
				{
					_IndexArray.Add(i);
				}
			}
			return _IndexArray;
		}

		/// <summary>
		/// Only checks boxes and never unchecks any. Each check goes through the exclusivity
		/// handler, so it takes that column away from every other row. Entries must be boxed ints
		/// from 0 to 7, otherwise the cast or the array index throws.
		/// </summary>
		public void SetCheckedOnRow(int row,System.Collections.ArrayList IdArray)
		{
			foreach(int iday in IdArray)
			{
				CheckBox_Array[row,iday].Checked = true;
			}
		}

		/// <summary>
		/// Unchecks only the active rectangle, and each uncheck raises OnGroupGrid_Changed.
		/// </summary>
		public void Clear()
		{
			for(int i = 0;i <= MaxRowIndex;i++)
			{
				for(int j = 0;j <= MaxColIndex;j++)
				{
					CheckBox_Array[i,j].Checked = false;
				}
			}
			return;
		}

		/// <summary>
		/// Does nothing when every required day is covered. Otherwise it gives the forced days to
		/// the first empty group, or asks the user when no group is empty.
		/// </summary>
		public void ManageTheUndefinedDays(bool extra)
		{
			if(this.IsAllDaysSelected() == false)
			{
				ArrayList _FreeGroups = GetFreeGroups();
				if(_FreeGroups.Count > 0)
				{
					// Uncovered days above LastDefinedDay are not forced, apart from the one extra
					// day. If the force list is empty, the grid stays unchanged.
					SetCheckedOnRow((int)_FreeGroups[0],GetDaysToForce(extra));
				}
				else
				{
					// Yes returns with the days still uncovered. No aborts the operation by
					// throwing SchedulerException to the caller.
					DialogResult dr = MessageBox.Show("There are some days undefined and all the groups are selected.\nThis setting could be not consistent.\nAre you sure you want to save?","",MessageBoxButtons.YesNo,MessageBoxIcon.Question);
					if(dr == DialogResult.No)
					{
						throw new SchedulerException("Operation cancelled by user.");
					}
				}
			}
			return;
		}

		/// <summary>
		/// The loop bound pairs (i, i + 1) only up to (MaxColIndex - 2, MaxColIndex - 1). With 8
		/// columns the last pair tested is (5, 6), so column 7 never counts.
		/// </summary>
		public bool HasContiguousDays(int gr)
		{
			for(int i = 0;i < (MaxColIndex - 1);i++)
			{
				if(CheckBox_Array[gr,i].Checked && CheckBox_Array[gr,i + 1].Checked)
				{
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Reads column 6 directly, whatever MaxColIndex is.
		/// </summary>
		public bool ContainsSunday(int gr)
		{
			return CheckBox_Array[gr,6].Checked;
		}

		/// <summary>
		/// Reads column 0 of the row.
		/// </summary>
		public bool ContainsMonday(int gr)
		{
			return CheckBox_Array[gr,0].Checked;
		}

		public bool ContainsHoliday(int gr)
		{
			return CheckBox_Array[gr,7].Checked;
		}

		/// <summary>
		/// Event groups are numbered from 1, so row gr matches Group gr + 1. It returns the Value
		/// of the first event in collection order that begins at 00:00; seconds are ignored. It
		/// returns -1 when no event matches.
		/// </summary>
		public int GetEventStartingAtMidnight(int gr,SchedEventCollection sec)
		{
			foreach(SchedEvent ev in sec)
			{
				if(ev.Group == (gr + 1))
				{
					if((ev.dateBegin.Hour == 0) && (ev.dateBegin.Minute == 0))
					{
						return ev.Value;
					}
				}
			}
			return -1;
		}

		/// <summary>
		/// Only the seconds field of dateEnd is tested, so any end time with 59 seconds matches,
		/// for example 23:59:59 or 12:30:59. It returns -1 when no event matches.
		/// </summary>
		public int GetEventEndingAtMidnight(int gr,SchedEventCollection sec)
		{
			foreach(SchedEvent ev in sec)
			{
				if(ev.Group == (gr + 1))
				{
					if(ev.dateEnd.Second == 59)
					{
						return ev.Value;
					}
				}
			}
			return -1;
		}

		/// <summary>
		/// Returns the first active row with column 0 checked, or -1 if none. Because of the
		/// exclusivity rule, at most one row can have it.
		/// </summary>
		public int SearchForMonday()
		{
			for(int i = 0;i <= MaxRowIndex;i++)
			{
				if(CheckBox_Array[i,0].Checked)
				{
					return i;
				}
			}
			return -1;
		}

		/// <summary>
		/// All 64 box handlers funnel into this method. Checking a box unchecks the same column in
		/// every other active row, so each active column belongs to at most one group. Rows beyond
		/// MaxRowIndex are not touched.
		/// </summary>
		private void checkBox_CheckedChanged(object sender,int row,int column)
		{
			if(CheckBox_Array[row,column].Checked)
			{
				for(int i = 0;i <= MaxRowIndex;i++)
				{
					if(i != row)
					{
						// Each uncheck re-enters this handler for that box, skips the block above
						// and raises OnGroupGrid_Changed. So checking a column that another row
						// held raises the event twice.
						CheckBox_Array[i,column].Checked = false;
					}
					else
					{
						// This box is already checked, so the assignment changes nothing and
						// raises no further CheckedChanged.
						CheckBox_Array[i,column].Checked = true;
					}
				}
			}

			// Raised for unchecks as well as checks.
			if (OnGroupGrid_Changed != null)
				OnGroupGrid_Changed(this);
		}

		/// <summary>
		/// Each handler below passes the fixed row and column of the box it is wired to in
		/// InitializeComponent.
		/// </summary>
		private void checkBox_00_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,0,0);
		}

		private void checkBox_01_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,0,1);
		}

		private void checkBox_02_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,0,2);
		}

		private void checkBox_03_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,0,3);
		}

		private void checkBox_04_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,0,4);
		}

		private void checkBox_06_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,0,6);
		}

		private void checkBox_07_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,0,7);
		}

		private void checkBox_10_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,1,0);
		}

		private void checkBox_11_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,1,1);
		}

		private void checkBox_12_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,1,2);
		}

		private void checkBox_13_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,1,3);
		}

		private void checkBox_14_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,1,4);
		}

		private void checkBox_15_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,1,5);
		}

		private void checkBox_16_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,1,6);
		}

		private void checkBox_17_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,1,7);
		}

		private void checkBox_20_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,2,0);
		}

		private void checkBox_21_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,2,1);
		}

		private void checkBox_22_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,2,2);
		}

		private void checkBox_23_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,2,3);
		}

		private void checkBox_24_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,2,4);
		}

		private void checkBox_25_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,2,5);
		}

		private void checkBox_26_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,2,6);
		}

		private void checkBox_27_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,2,7);
		}

		private void checkBox_30_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,3,0);
		}

		private void checkBox_31_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,3,1);
		}

		private void checkBox_32_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,3,2);
		}

		private void checkBox_33_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,3,3);
		}

		private void checkBox_34_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,3,4);
		}

		private void checkBox_35_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,3,5);
		}

		private void checkBox_36_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,3,6);
		}

		private void checkBox_37_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,3,7);
		}

		private void checkBox_40_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,4,0);
		}

		private void checkBox_41_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,4,1);
		}

		private void checkBox_42_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,4,2);
		}

		private void checkBox_43_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,4,3);
		}

		private void checkBox_44_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,4,4);
		}

		private void checkBox_45_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,4,5);
		}

		private void checkBox_46_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,4,6);
		}

		private void checkBox_47_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,4,7);
		}

		private void checkBox_50_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,5,0);
		}

		private void checkBox_51_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,5,1);
		}

		private void checkBox_52_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,5,2);
		}

		private void checkBox_53_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,5,3);
		}

		private void checkBox_54_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,5,4);
		}

		private void checkBox_55_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,5,5);
		}

		private void checkBox_56_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,5,6);
		}

		private void checkBox_57_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,5,7);
		}

		private void checkBox_60_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,6,0);
		}

		private void checkBox_61_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,6,1);
		}

		private void checkBox_62_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,6,2);
		}

		private void checkBox_63_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,6,3);
		}

		private void checkBox_64_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,6,4);
		}

		private void checkBox_65_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,6,5);
		}

		private void checkBox_66_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,6,6);
		}

		private void checkBox_67_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,6,7);
		}

		private void checkBox_70_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,7,0);
		}

		private void checkBox_71_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,7,1);
		}

		private void checkBox_72_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,7,2);
		}

		private void checkBox_74_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,7,4);
		}

		private void checkBox_75_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,7,5);
		}

		private void checkBox_76_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,7,6);
		}

		private void checkBox_77_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,7,7);
		}

		/// <summary>
		/// InitializeComponent wires this handler to checkBox_05, despite the different name. It
		/// passes row 0, column 5.
		/// </summary>
		private void checkBox05_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,0,5);
		}

		private void checkBox_73_CheckedChanged(object sender, System.EventArgs e)
		{
			checkBox_CheckedChanged(sender,7,3);
		}

	}
}
