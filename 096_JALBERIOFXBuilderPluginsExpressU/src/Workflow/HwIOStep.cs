/*
 * Provides a wizard step where the user assigns each analog and digital hardware object to a
 * channel, and keeps a per-device summary of how many channels are used. LoadData builds one grid
 * model per object kind, shows a tab only for kinds that have rows, and builds the summary labels.
 * It then counts usage once to set validity. Each combo edit is committed at once, written to the
 * bound object and recounted. The result sets IsNextEnabled and is pushed to the wizard through
 * OnForceValidation. The summary labels are created by pInitSummary, and their text also serves as
 * the usage counters, so pInitSummary must run before any count.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using JALBERIO.FXBuilder.Plugins.Express.UI.UserControls;
using JALBERIO.UI.UserControls.TableDataGridView;

using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.FXBuilder.Express.Server.HwObjects;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.IOMs;

namespace JALBERIO.FXBuilder.Plugins.Express.UI.Workflow
{
	public class HwIOStep : BaseStep
	{
		//-----------------------------------------------------------------------
		ExpressContext m_Context;

		/// <summary>
		/// Rebuilt on every LoadData; pGetGridModel picks one of these by the runtime type of a
		/// row's bound object.
		/// </summary>
		AIGridModel m_aiModel;
		AOGridModel m_aoModel;
		DIGridModel m_diModel;
		DOGridModel m_doModel;

		/// <summary>
		/// Index 0 is the controller device and index i is module IOMs[i - 1]. Text holds the
		/// running count and ForeColor shows whether it exceeds capacity.
		/// </summary>
		Label[] m_aiValueLabels;
		Label[] m_aoValueLabels;
		Label[] m_diValueLabels;
		Label[] m_doValueLabels;

		//-----------------------------------------------------------------------
		bool m_isValidApplication;

		//-----------------------------------------------------------------------
		private System.ComponentModel.IContainer components;
		private TabControl tabControl1;
		private TabPage tabPageAI;
		private TabPage tabPageAO;
		private TabPage tabPageDI;
		private TabPage tabPageDO;
		private JALBERIOGrid gridAO;
		private JALBERIOGrid gridDI;
		private JALBERIOGrid gridDO;
		private Label lblNoIO;
		private GroupBox groupSummary;
		private PictureBox pctWarning;
		private Label lblWarning;
		private JALBERIOGrid gridAI;

		//-----------------------------------------------------------------------
		public HwIOStep()
		{
			// Builds the designer controls, which must exist before the grid settings and handlers
			// below are applied to them.
			InitializeComponent();

			m_Caption = "Configure Hardware I/O";

			gridAI.InnerGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			gridAO.InnerGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			gridDI.InnerGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
			gridDO.InnerGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;

			// With EditOnKeystrokeOrF2, a click alone would not open the cell; this handler turns
			// each click into F2 so a combo opens on one click.
			gridAI.InnerGrid.CellClick += new DataGridViewCellEventHandler(InnerGrid_CellClick);
			gridAO.InnerGrid.CellClick += new DataGridViewCellEventHandler(InnerGrid_CellClick);
			gridDI.InnerGrid.CellClick += new DataGridViewCellEventHandler(InnerGrid_CellClick);
			gridDO.InnerGrid.CellClick += new DataGridViewCellEventHandler(InnerGrid_CellClick);
		}

		//-----------------------------------------------------------------------
		public override eStepType StepType
		{
			get
			{
				return eStepType.HwConfiguration;
			}
		}

		//-----------------------------------------------------------------------
		public override bool IsNextEnabled
		{
			get
			{
				// Starts true in LoadData and is recomputed by pPreviewStatus after every combo
				// edit.
				return m_isValidApplication;
			}
		}

		//-----------------------------------------------------------------------
		public override void LoadData(ExpressContext data)
		{
			// Removes all tab pages so the calls below re-add, in AI, AO, DI, DO order, only the
			// kinds whose model has rows.
			tabControl1.Controls.Clear();

			m_aiModel = new AIGridModel(data, gridAI);
			pManageTabPage(m_aiModel.Rows > 0, tabPageAI);

			m_aoModel = new AOGridModel(data, gridAO);
			pManageTabPage(m_aoModel.Rows > 0, tabPageAO);

			m_diModel = new DIGridModel(data, gridDI);
			pManageTabPage(m_diModel.Rows > 0, tabPageDI);

			m_doModel = new DOGridModel(data, gridDO);
			pManageTabPage(m_doModel.Rows > 0, tabPageDO);

			// Must come before pShowChannelsUsage, which writes into the label arrays created
			// here.
			pInitSummary(data);
			pShowChannelsUsage(data);
			m_Context = data;
			m_isValidApplication = true;

			// Counts only the tab pages just re-added, so the message shows when all four models
			// are empty.
			lblNoIO.Visible = tabControl1.Controls.Count == 0;

			// Runs with m_Context already set. It recounts, builds the inner IOM structure and
			// raises OnForceValidation so the wizard reads IsNextEnabled.
			pPreviewStatus(false, null, null);
		}

		//-----------------------------------------------------------------------
		void InnerGrid_CellClick(object sender, DataGridViewCellEventArgs e)
		{
			SendKeys.SendWait("{F2}");
		}

		//-----------------------------------------------------------------------
		void grid_OnCurrentCellDirtyStateChanged(object sender, EventArgs e)
		{
			JALBERIOGrid grid = sender as JALBERIOGrid;
			// Commits the combo choice as soon as it changes, so OnCellValueChanged fires without
			// the user leaving the cell.
			grid.CommitEdit(DataGridViewDataErrorContexts.Commit);
		}

		//-----------------------------------------------------------------------
		void grid_OnCellValueChanged(object sender, JALBERIOGridCellEventArgs e)
		{
			JALBERIOGridRow gridRow = e.BoundRow;
			object boundItem = gridRow.BoundItem;
			HwBaseGridModel gridModel = pGetGridModel(boundItem);

			// Edits made while a model has IsUpdating set are ignored, and rows whose object is
			// none of the four kinds give a null model.
			if (gridModel != null && !gridModel.IsUpdating)
			{
				DataGridViewComboBoxCell comboboxCell = gridRow.Cells[e.ColumnIndex] as DataGridViewComboBoxCell;

				if (comboboxCell != null)
				{
					DataGridViewComboBoxEditingControl comboboxControl = (DataGridViewComboBoxEditingControl)(sender as JALBERIOGrid).InnerGrid.EditingControl;
					if (comboboxControl != null)
					{
						// Takes the item picked in the open editor and writes it to the cell
						// before the model updates the bound object with it.
						object selectedValue = comboboxControl.SelectedItem;
						gridRow.Cells[e.ColumnIndex].Value = selectedValue;
						gridModel.UpdateObjectStatus((BaseHwObj)boundItem, selectedValue);
					}

					// Any combo column triggers a recount, but the per-object channel check runs
					// only when the edited column is the model's channel column.
					pPreviewStatus(e.ColumnIndex == gridModel.GetChannelColumnIndex(), (BaseHwObj)boundItem, gridModel);
				}
			}
		}

		HwBaseGridModel pGetGridModel(object boundItem)
		{

			HwBaseGridModel gridModel = null;
			if (boundItem is AI)
			{
				gridModel = m_aiModel;
			}
            else if (boundItem is AO)
			{
				gridModel = m_aoModel;
			}
			else if (boundItem is DI)
			{
				gridModel = m_diModel;
			}
			else if (boundItem is DO)
			{
				gridModel = m_doModel;
			}
			return gridModel;
		}

		void pPreviewStatus(bool channelChanged, BaseHwObj changedObject, HwBaseGridModel gridModel)
		{
			// The warning below reflects only this count check; a failed IsValidChannel result
			// later clears m_isValidApplication without showing it.
			m_isValidApplication = pShowChannelsUsage(m_Context);

			ChannelsDeployer deployer = new ChannelsDeployer(m_Context);
			// Rebuilt on each preview from the current context.
			deployer.CreateInnerIOMStructure();

			if (!m_isValidApplication)
			{
				pctWarning.Visible = true;
				lblWarning.Visible = true;
				lblWarning.Text = "Error:\nCheck the Channels.";
			}
			else
			{
				pctWarning.Visible = false;
				lblWarning.Visible = false;
			}

			if (m_isValidApplication)
			{
				if (channelChanged)
				{
					// Reached only when the counts are within capacity and a channel cell was
					// edited, so gridModel and changedObject are non-null here.
					m_isValidApplication = gridModel.IsValidChannel(changedObject);
				}
			}

			OnForceValidation(this, EventArgs.Empty);
		}

		//-----------------------------------------------------------------------
		void tabPage_Enter(object sender, EventArgs e)
		{
			TabPage tabPage = sender as TabPage;
			foreach (Control ctrl in tabPage.Controls)
			{
				JALBERIOGrid grid = ctrl as JALBERIOGrid;
				if (grid != null)
				{
					// Reloads every grid on the page each time the tab is entered, so the grid
					// shows the current values of its bound objects.
					grid.RefreshAllValues();
				}
			}
		}

		//-----------------------------------------------------------------------
		bool pShowChannelsUsage(ExpressContext data)
		{
			bool isValidApplication = true;
			// One column for the controller plus one per module; for example, two modules give
			// three columns, 0 to 2.
			int numberOfDevices = data.SelectedDeviceIOM.NumberOfIOM + 1;

			for (int i = 0; i < numberOfDevices; i++)
			{
				// Counts are rebuilt from zero on every pass; without this reset each preview
				// would add to the previous totals.
				m_aiValueLabels[i].Text = "0";
				m_diValueLabels[i].Text = "0";
				m_aoValueLabels[i].Text = "0";
				m_doValueLabels[i].Text = "0";
			}

			// Uses &= so every list is still counted and displayed even after one has failed.
			isValidApplication &= pShowChannelsUsage(data, data.HwObjectContainer.AIs, numberOfDevices);
			isValidApplication &= pShowChannelsUsage(data, data.HwObjectContainer.AOs, numberOfDevices);
			isValidApplication &= pShowChannelsUsage(data, data.HwObjectContainer.DIs, numberOfDevices);
			isValidApplication &= pShowChannelsUsage(data, data.HwObjectContainer.DOs, numberOfDevices);

			return isValidApplication;
		}
		
		//-----------------------------------------------------------------------
        bool pShowChannelsUsage(ExpressContext data, IEnumerable oHwObjects, int numberOfDevices)
		{
			int numberOfAIs = 0;
			int numberOfAOs = 0;
			int numberOfDIs = 0;
			int numberOfDOs = 0;
			bool isValidApplication = true;
			int colIndex;
			

			foreach (BaseHwObj oHwObj in oHwObjects)
			{
				// A module object with ExternalIndex 0 lands in column 1 and reads its capacity
				// from IOMs[0].
				colIndex = oHwObj.ExternalIndex + 1;

				if (oHwObj.Localization == eObjectLocalization.Device)
				{
					colIndex = 0;

					IDevice fxDevice = data.SelectedDeviceIOM.FxDevice;

					// Capacity is read again for each object, from the device or module the object
					// sits on.
					numberOfAIs = fxDevice.NumberOfAIChannels;
					numberOfAOs = fxDevice.NumberOfAOChannels;
					numberOfDIs = fxDevice.NumberOfDIChannels;
					numberOfDOs = fxDevice.NumberOfDOChannels;
				}
				else
				{
					IIOMModel iom = data.SelectedDeviceIOM.IOMs[colIndex - 1].IOM;

					numberOfAIs = iom.NumberOfUniversalInputs;
					numberOfAOs = iom.NumberOfAnalogOutput;
					numberOfDIs = iom.NumberOfDigitalInput;
					numberOfDOs = iom.NumberOfDigitalOutput;
				}

				bool isValidBefore = isValidApplication;
				// Sorts by the destination channel type: the four AI variants share the AI
				// counter, DI and DI_NEG share the DI counter, and other types are not counted.
				switch (oHwObj.IOMDestinationChannel)
				{
					case eObjectType.AI:
					case eObjectType.AI_ST2:
					case eObjectType.AI_ST3:
					case eObjectType.AI_ST4:
						isValidApplication &= pIncValue(m_aiValueLabels, colIndex, numberOfAIs);
						break;

					case eObjectType.DI:
					case eObjectType.DI_NEG:
						isValidApplication &= pIncValue(m_diValueLabels, colIndex, numberOfDIs);
						break;

					case eObjectType.AO:
						isValidApplication &= pIncValue(m_aoValueLabels, colIndex, numberOfAOs);
						break;

					case eObjectType.DO:
						isValidApplication &= pIncValue(m_doValueLabels, colIndex, numberOfDOs);
						break;
				}

				// A controller object puts the running result back to what it was before it was
				// counted, so an overload in column 0 still shows in red but does not make the step
				// invalid on its own, while an earlier module overload in the same pass is kept.
				if (oHwObj.Localization == eObjectLocalization.Device)
				{
					//local devices are counted just once
					isValidApplication = isValidBefore;
				}
			}

			return isValidApplication;

		}

		//-----------------------------------------------------------------------
		bool pIncValue(Label[] oValueLabels, int index, int max)
		{
			int oldValue;
			// The label text is the counter; if parsing fails, oldValue is 0 and the count
			// restarts at 1.
			Int32.TryParse(oValueLabels[index].Text, out oldValue);
			oldValue++;

			oValueLabels[index].Text = oldValue.ToString();
			// For example, with max 4 and text "4", the count becomes 5, the label turns red and
			// false is returned.
			oValueLabels[index].ForeColor = oldValue > max ? Color.Red : Color.Green;

			return (oldValue <= max);
		}

		//-----------------------------------------------------------------------
		void pInitSummary(ExpressContext data)
		{
			int numberOfDevices = data.SelectedDeviceIOM.NumberOfIOM + 1;
			// Clearing also removes the warning picture and label, so they are added back before
			// the per-device labels.
			groupSummary.Controls.Clear();
			pctWarning.Visible = false;
			groupSummary.Controls.Add(pctWarning);
			groupSummary.Controls.Add(lblWarning);

			// This fixed width is used so that right-aligned counts line up against their "/max"
			// labels.
			Size boldLabelSize = new Size(23, 13);
			Label[] ctrlNo = new Label[numberOfDevices];
			Label[] ctrlA_D = new Label[numberOfDevices];
			m_aiValueLabels = new Label[numberOfDevices];
			Label[] ctrlAI = new Label[numberOfDevices];
			Label[] ctrlAO = new Label[numberOfDevices];
			m_aoValueLabels = new Label[numberOfDevices];
			Label[] ctrlAO_All = new Label[numberOfDevices];
			Label[] ctrlD_D = new Label[numberOfDevices];
			m_diValueLabels = new Label[numberOfDevices];
			Label[] ctrlDI_All = new Label[numberOfDevices];
			Label[] ctrlDI = new Label[numberOfDevices];
			m_doValueLabels = new Label[numberOfDevices];
			Label[] ctrlDO_All = new Label[numberOfDevices];

			// Each device takes four 13-pixel lines: name, AI or UI with AO, DI with DO, and a
			// blank spacer. With currentTop starting at 20, the second device's name is at 72.
			int currentTop = 20;
			int startLeft = 5;
			// The columns fall at x = 28 and 50 for the first pair and at 75, 98 and 120 for the
			// second.
			int aiValueLeft = startLeft + 23;
			int aiAllLeft = aiValueLeft + 22;
			int aoValueLeft = startLeft + 70;
			int aoAllLeft = aoValueLeft + 23;
			int aoAll2Left = aoAllLeft + 22;
			int lineHeight = 13;

			for (int i = 0; i < numberOfDevices; i++)
			{
				string name = "";
				string ioType = "";
				int numberOfAIs = 0;
				int numberOfAOs = 0;
				int numberOfDIs = 0;
				int numberOfDOs = 0;

				if (i == 0)
				{
					IDevice fxDevice = data.SelectedDeviceIOM.FxDevice;

					numberOfAIs = fxDevice.NumberOfAIChannels;
					numberOfAOs = fxDevice.NumberOfAOChannels;
					numberOfDIs = fxDevice.NumberOfDIChannels;
					numberOfDOs = fxDevice.NumberOfDOChannels;

					name = fxDevice.Name;
					// The controller's first input row is marked AI, and each module's is marked
					// UI, showing its universal-input count.
					ioType = "AI:";
				}
				else
				{
					IIOMModel iom = data.SelectedDeviceIOM.IOMs[i - 1].IOM;
					// Modules are numbered from 1 in the summary, matching their column index.
					name = iom.Model + " #" + i;

					numberOfAIs = iom.NumberOfUniversalInputs;
					numberOfAOs = iom.NumberOfAnalogOutput;
					numberOfDIs = iom.NumberOfDigitalInput;
					numberOfDOs = iom.NumberOfDigitalOutput;
					ioType = "UI:";
				}

				//Line 1
				ctrlNo[i] = pCreateLabel(groupSummary, Color.Blue, name, ContentAlignment.MiddleLeft, new Point(startLeft, currentTop));
				currentTop += lineHeight;

				//Line 2
				ctrlA_D[i] = pCreateLabel(groupSummary, Color.Black, ioType, ContentAlignment.MiddleLeft, new Point(startLeft, currentTop));
				m_aiValueLabels[i] = pCreateLabel(groupSummary, Color.Green, "0", ContentAlignment.MiddleRight, new Point(aiValueLeft, currentTop), boldLabelSize);
				ctrlAI[i] = pCreateLabel(groupSummary, Color.Black, "/" + numberOfAIs, ContentAlignment.MiddleLeft, new Point(aiAllLeft, currentTop), boldLabelSize);
				ctrlAO[i] = pCreateLabel(groupSummary, Color.Black, "AO:", ContentAlignment.MiddleLeft, new Point(aoValueLeft, currentTop));
				m_aoValueLabels[i] = pCreateLabel(groupSummary, Color.Green, "0", ContentAlignment.MiddleRight, new Point(aoAllLeft, currentTop), boldLabelSize);
				ctrlAO_All[i] = pCreateLabel(groupSummary, Color.Black, "/" + numberOfAOs, ContentAlignment.MiddleLeft, new Point(aoAll2Left, currentTop), boldLabelSize);
				currentTop += lineHeight;

				//Line3
				ctrlD_D[i] = pCreateLabel(groupSummary, Color.Black, "DI:", ContentAlignment.MiddleLeft, new Point(startLeft, currentTop));
				m_diValueLabels[i] = pCreateLabel(groupSummary, Color.Green, "0", ContentAlignment.MiddleRight, new Point(aiValueLeft, currentTop), boldLabelSize);
				ctrlDI_All[i] = pCreateLabel(groupSummary, Color.Black, "/" + numberOfDIs, ContentAlignment.MiddleLeft, new Point(aiAllLeft, currentTop), boldLabelSize);
				ctrlDI[i] = pCreateLabel(groupSummary, Color.Black, "DO:", ContentAlignment.MiddleLeft, new Point(aoValueLeft, currentTop));
				m_doValueLabels[i] = pCreateLabel(groupSummary, Color.Green, "0", ContentAlignment.MiddleRight, new Point(aoAllLeft, currentTop), boldLabelSize);
				ctrlDO_All[i] = pCreateLabel(groupSummary, Color.Black, "/" + numberOfDOs, ContentAlignment.MiddleLeft, new Point(aoAll2Left, currentTop), boldLabelSize);
				currentTop += lineHeight;

				// Leaves an empty line between devices.
				currentTop += lineHeight;
			}
		}

		//-----------------------------------------------------------------------
		Label pCreateLabel(GroupBox oContainer, Color color, string sText, ContentAlignment allignment, Point location)
		{
			Label ctrl = new Label();
			ctrl.Text = sText;
			ctrl.ForeColor = color;
			ctrl.Location = location;
			ctrl.TextAlign = allignment;
			ctrl.AutoSize = true;
			// Each label gets a 7.5-point font and is added to the container before it is
			// returned.
			ctrl.Font = new Font("Microsoft Sans Serif", 7.5f);

			oContainer.Controls.Add(ctrl);
			return ctrl;
		}

		//-----------------------------------------------------------------------
		Label pCreateLabel(GroupBox oContainer, Color color, string sText, ContentAlignment allignment, Point location, Size size)
		{
			Label ctrl = pCreateLabel(oContainer, color, sText, allignment, location);

			// Turns off the AutoSize set by the base overload so the given size and alignment
			// apply.
			ctrl.AutoSize = false;
			ctrl.Size = size;

			return ctrl;
		}

		//-----------------------------------------------------------------------
		void pManageTabPage(bool isVisible, TabPage oTabPage)
		{
			if (isVisible)
			{
				// Pages with no rows are simply not added; the earlier Clear has already removed
				// them.
				tabControl1.Controls.Add(oTabPage);
			}
		}

		//-----------------------------------------------------------------------
		protected override void Dispose(bool disposing)
		{
			// Disposes only the designer container when called from Dispose(), not from a
			// finalizer.
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		//-----------------------------------------------------------------------
		private void InitializeComponent()
		{
			this.tabControl1 = new TabControl();
			this.tabPageAI = new TabPage();
			this.gridAI = new JALBERIOGrid();
			this.tabPageAO = new TabPage();
			this.gridAO = new JALBERIOGrid();
			this.tabPageDI = new TabPage();
			this.gridDI = new JALBERIOGrid();
			this.tabPageDO = new TabPage();
			this.gridDO = new JALBERIOGrid();
			this.lblNoIO = new Label();
			this.groupSummary = new GroupBox();
			this.lblWarning = new Label();
			this.pctWarning = new PictureBox();
			this.tabControl1.SuspendLayout();
			this.tabPageAI.SuspendLayout();
			this.tabPageAO.SuspendLayout();
			this.tabPageDI.SuspendLayout();
			this.tabPageDO.SuspendLayout();
			this.groupSummary.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.pctWarning)).BeginInit();
			this.SuspendLayout();
			// 
			// tabControl1
			// 
			this.tabControl1.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Left) | AnchorStyles.Right)));
			this.tabControl1.Controls.Add(this.tabPageAI);
			this.tabControl1.Controls.Add(this.tabPageAO);
			this.tabControl1.Controls.Add(this.tabPageDI);
			this.tabControl1.Controls.Add(this.tabPageDO);
			this.tabControl1.Location = new Point(3, 0);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new Size(598, 346);
			this.tabControl1.TabIndex = 1;
			// 
			// tabPageAI
			// 
			this.tabPageAI.Controls.Add(this.gridAI);
			this.tabPageAI.Location = new Point(4, 22);
			this.tabPageAI.Name = "tabPageAI";
			this.tabPageAI.Padding = new Padding(3);
			this.tabPageAI.Size = new Size(590, 320);
			this.tabPageAI.TabIndex = 0;
			this.tabPageAI.Text = "Analog Inputs";
			this.tabPageAI.UseVisualStyleBackColor = true;
			this.tabPageAI.Enter += new EventHandler(this.tabPage_Enter);
			// 
			// gridAI
			// 
			this.gridAI.AllowMouseRigthClickToChangeCellSelection = false;
			this.gridAI.BackColor = Color.LightGray;
			this.gridAI.ColumnHeadersHeight = 34;
			this.gridAI.CurrentCell = null;
			this.gridAI.Dock = DockStyle.Fill;
			this.gridAI.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
			this.gridAI.Location = new Point(3, 3);
			this.gridAI.MultiSelect = true;
			this.gridAI.Name = "gridAI";
			this.gridAI.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
			this.gridAI.Size = new Size(584, 314);
			this.gridAI.TabIndex = 2;
			this.gridAI.ValidateOnLostFocus = false;
			this.gridAI.OnCellValueChanged += new JALBERIOGridCellEventHandler(this.grid_OnCellValueChanged);
			this.gridAI.OnCurrentCellDirtyStateChanged += new EventHandler(this.grid_OnCurrentCellDirtyStateChanged);
			// 
			// tabPageAO
			// 
			this.tabPageAO.Controls.Add(this.gridAO);
			this.tabPageAO.Location = new Point(4, 22);
			this.tabPageAO.Name = "tabPageAO";
			this.tabPageAO.Padding = new Padding(3);
			this.tabPageAO.Size = new Size(590, 320);
			this.tabPageAO.TabIndex = 1;
			this.tabPageAO.Text = "Analog Outputs";
			this.tabPageAO.UseVisualStyleBackColor = true;
			this.tabPageAO.Enter += new EventHandler(this.tabPage_Enter);
			// 
			// gridAO
			// 
			this.gridAO.AllowMouseRigthClickToChangeCellSelection = false;
			this.gridAO.BackColor = Color.LightGray;
			this.gridAO.ColumnHeadersHeight = 34;
			this.gridAO.CurrentCell = null;
			this.gridAO.Dock = DockStyle.Fill;
			this.gridAO.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
			this.gridAO.Location = new Point(3, 3);
			this.gridAO.MultiSelect = true;
			this.gridAO.Name = "gridAO";
			this.gridAO.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
			this.gridAO.Size = new Size(584, 314);
			this.gridAO.TabIndex = 2;
			this.gridAO.ValidateOnLostFocus = false;
			this.gridAO.OnCellValueChanged += new JALBERIOGridCellEventHandler(this.grid_OnCellValueChanged);
			this.gridAO.OnCurrentCellDirtyStateChanged += new EventHandler(this.grid_OnCurrentCellDirtyStateChanged);
			// 
			// tabPageDI
			// 
			this.tabPageDI.Controls.Add(this.gridDI);
			this.tabPageDI.Location = new Point(4, 22);
			this.tabPageDI.Name = "tabPageDI";
			this.tabPageDI.Size = new Size(590, 320);
			this.tabPageDI.TabIndex = 2;
			this.tabPageDI.Text = "Digital Inputs";
			this.tabPageDI.UseVisualStyleBackColor = true;
			this.tabPageDI.Enter += new EventHandler(this.tabPage_Enter);
			// 
			// gridDI
			// 
			this.gridDI.AllowMouseRigthClickToChangeCellSelection = false;
			this.gridDI.BackColor = Color.LightGray;
			this.gridDI.ColumnHeadersHeight = 34;
			this.gridDI.CurrentCell = null;
			this.gridDI.Dock = DockStyle.Fill;
			this.gridDI.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
			this.gridDI.Location = new Point(0, 0);
			this.gridDI.MultiSelect = true;
			this.gridDI.Name = "gridDI";
			this.gridDI.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
			this.gridDI.Size = new Size(590, 320);
			this.gridDI.TabIndex = 2;
			this.gridDI.ValidateOnLostFocus = false;
			this.gridDI.OnCellValueChanged += new JALBERIOGridCellEventHandler(this.grid_OnCellValueChanged);
			this.gridDI.OnCurrentCellDirtyStateChanged += new EventHandler(this.grid_OnCurrentCellDirtyStateChanged);
			// 
			// tabPageDO
			// 
			this.tabPageDO.Controls.Add(this.gridDO);
			this.tabPageDO.Location = new Point(4, 22);
			this.tabPageDO.Name = "tabPageDO";
			this.tabPageDO.Size = new Size(590, 320);
			this.tabPageDO.TabIndex = 3;
			this.tabPageDO.Text = "Digital Outputs";
			this.tabPageDO.UseVisualStyleBackColor = true;
			this.tabPageDO.Enter += new EventHandler(this.tabPage_Enter);
			// 
			// gridDO
			// 
			this.gridDO.AllowMouseRigthClickToChangeCellSelection = false;
			this.gridDO.BackColor = Color.LightGray;
			this.gridDO.ColumnHeadersHeight = 34;
			this.gridDO.CurrentCell = null;
			this.gridDO.Dock = DockStyle.Fill;
			this.gridDO.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
			this.gridDO.Location = new Point(0, 0);
			this.gridDO.MultiSelect = true;
			this.gridDO.Name = "gridDO";
			this.gridDO.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;
			this.gridDO.Size = new Size(590, 320);
			this.gridDO.TabIndex = 2;
			this.gridDO.ValidateOnLostFocus = false;
			this.gridDO.OnCellValueChanged += new JALBERIOGridCellEventHandler(this.grid_OnCellValueChanged);
			this.gridDO.OnCurrentCellDirtyStateChanged += new EventHandler(this.grid_OnCurrentCellDirtyStateChanged);
			// 
			// lblNoIO
			// 
			this.lblNoIO.AutoSize = true;
			this.lblNoIO.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Bold, GraphicsUnit.Point, ((byte)(0)));
			this.lblNoIO.Location = new Point(99, 90);
			this.lblNoIO.Name = "lblNoIO";
			this.lblNoIO.Size = new Size(150, 16);
			this.lblNoIO.TabIndex = 2;
			this.lblNoIO.Text = "No Hw I/O available.";
			this.lblNoIO.Visible = false;
			// 
			// groupSummary
			// 
			this.groupSummary.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Bottom) | AnchorStyles.Right)));
			this.groupSummary.Controls.Add(this.lblWarning);
			this.groupSummary.Controls.Add(this.pctWarning);
			this.groupSummary.Location = new Point(600, 3);
			this.groupSummary.Name = "groupSummary";
			this.groupSummary.Size = new Size(142, 341);
			this.groupSummary.TabIndex = 3;
			this.groupSummary.TabStop = false;
			this.groupSummary.Text = "Summary";
			// 
			// lblWarning
			// 
			this.lblWarning.Anchor = ((AnchorStyles)(((AnchorStyles.Bottom | AnchorStyles.Left) | AnchorStyles.Right)));
			this.lblWarning.AutoSize = true;
			this.lblWarning.Font = new Font("Microsoft Sans Serif", 6.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
			this.lblWarning.Location = new Point(54, 294);
			this.lblWarning.Name = "lblWarning";
			this.lblWarning.Size = new Size(39, 24);
			this.lblWarning.TabIndex = 1;
			this.lblWarning.Text = "Warning\r\n\r\n";
			this.lblWarning.Visible = false;
			// 
			// pctWarning
			// 
			this.pctWarning.Anchor = ((AnchorStyles)(((AnchorStyles.Bottom | AnchorStyles.Left) | AnchorStyles.Right)));
			this.pctWarning.Image = Resource1.errorBig;
			this.pctWarning.Location = new Point(0, 294);
			this.pctWarning.Name = "pctWarning";
			this.pctWarning.Size = new Size(48, 45);
			this.pctWarning.SizeMode = PictureBoxSizeMode.CenterImage;
			this.pctWarning.TabIndex = 0;
			this.pctWarning.TabStop = false;
			this.pctWarning.Visible = false;
			// 
			// HwIOStep
			// 
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.groupSummary);
			this.Controls.Add(this.lblNoIO);
			this.Controls.Add(this.tabControl1);
			this.Name = "HwIOStep";
			this.Size = new Size(747, 349);
			this.tabControl1.ResumeLayout(false);
			this.tabPageAI.ResumeLayout(false);
			this.tabPageAO.ResumeLayout(false);
			this.tabPageDI.ResumeLayout(false);
			this.tabPageDO.ResumeLayout(false);
			this.groupSummary.ResumeLayout(false);
			this.groupSummary.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.pctWarning)).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
