/*
 * Edits the display texts and selection of a list of enumeration or preference states in a grid.
 * Each row shows a selection checkbox, or a radio option in single-selection mode, the read-only
 * original text and an editable displayed text; language preferences also get a combo for the
 * associated language. SetContent wraps the statuses in an EditableItems binding list, stores
 * editing settings in the grid's Tag, then InitBinding adjusts the columns and binds the list.
 * Text and selection edits stay in the wrappers until ApplyChanges writes them back, and callers
 * can check HasErrors first. Every ListChanged of the list is forwarded as StatusChanged.
 */
#region using directives
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Types;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Languages;
#endregion

namespace  JALBERIO.FX.Displays.UI.Controls
{
	public class EnumStatesEditor : UserControl
	{
		#region Fields
		private IContainer components = null;
		private EditingDataGridView dgvMain;
		DataGridViewCheckBoxColumn dataGridViewCheckBoxColumn1;
		DataGridViewDisplayTextColumn2 dataGridViewDisplayTextColumn1;
		DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
		DataGridViewCheckBoxColumn dgcIsSelected;
		DataGridViewTextBoxColumn dgcOriginalText;
		DataGridViewComboBoxColumn colLanguages;
		DataGridViewDisplayTextColumn2 dgcText;
		/// <summary>
		/// Set by CacheParameters. When true, InitBinding swaps column 0 for an option column named
		/// dgcIsSelectedSingle, and clicks in column 0 make the clicked row the only selected one.
		/// </summary>
		private bool mSingleSelectionMode = false;
		private EditableItems mEditableItems; 
		private BindingList<IApplicationLanguage> mLanguages;
		/// <summary>
		/// Set only by the language overload of SetContent. It turns on the language combo, the
		/// read-only rows without a language, the lock on row 0's combo and the reset on data
		/// errors.
		/// </summary>
		private bool mIsLanguage = false;

		/// <summary>
		/// Makes OnPaint call DisableUnusedLanguageRows only once; later changes are handled per
		/// row in dgvMain_CellEndEdit.
		/// </summary>
		private bool mIsInitialized = false;

		/// <summary>
		/// Raised for every ListChanged of the item list, including each property change of a
		/// single item.
		/// </summary>
		public event EventHandler StatusChanged;
		#endregion
		#region Constructor
		public EnumStatesEditor()
		{
			InitializeComponent();  
		}
		#endregion
		#region Component Designer generated code
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle4 = new DataGridViewCellStyle();
			this.dgvMain = new EditingDataGridView();
			this.dgcIsSelected = new DataGridViewCheckBoxColumn();
			this.dgcOriginalText = new DataGridViewTextBoxColumn();
			this.colLanguages = new DataGridViewComboBoxColumn();
			this.dgcText = new DataGridViewDisplayTextColumn2();
			this.dataGridViewCheckBoxColumn1 = new DataGridViewCheckBoxColumn();
			this.dataGridViewDisplayTextColumn1 = new DataGridViewDisplayTextColumn2();
			this.dataGridViewTextBoxColumn1 = new DataGridViewTextBoxColumn();
			((ISupportInitialize)(this.dgvMain)).BeginInit();
			this.SuspendLayout();
			// 
			// dgvMain
			// 
			this.dgvMain.AllowUserToAddRows = false;
			this.dgvMain.AllowUserToDeleteRows = false;
			this.dgvMain.AllowUserToResizeColumns = false;
			this.dgvMain.AllowUserToResizeRows = false;
			this.dgvMain.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvMain.Columns.AddRange(new DataGridViewColumn[] {
				this.dgcIsSelected,
				this.dgcOriginalText,
				this.colLanguages,
				this.dgcText});
			this.dgvMain.Dock = DockStyle.Fill;
			this.dgvMain.Location = new Point(0, 0);
			this.dgvMain.Name = "dgvMain";
			this.dgvMain.RowHeadersVisible = false;
			this.dgvMain.Size = new Size(407, 178);
			this.dgvMain.TabIndex = 1;
			this.dgvMain.CellBeginEdit += new DataGridViewCellCancelEventHandler(this.dgvMain_CellBeginEdit);
			this.dgvMain.CellEndEdit += new DataGridViewCellEventHandler(this.dgvMain_CellEndEdit);
			this.dgvMain.DataError += new DataGridViewDataErrorEventHandler(this.dgvMain_DataError);
			this.dgvMain.CellContentClick += new DataGridViewCellEventHandler(this.dgvMain_CellContentClick);
			// 
			// dgcIsSelected
			// 
			this.dgcIsSelected.DataPropertyName = "IsSelected";
			this.dgcIsSelected.HeaderText = "Is Selected";
			this.dgcIsSelected.Name = "dgcIsSelected";
			this.dgcIsSelected.Resizable = DataGridViewTriState.False;
			this.dgcIsSelected.Width = 80;
			// 
			// dgcOriginalText
			// 
			this.dgcOriginalText.DataPropertyName = "OriginalText";
			dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.dgcOriginalText.DefaultCellStyle = dataGridViewCellStyle1;
			this.dgcOriginalText.HeaderText = "States";
			this.dgcOriginalText.Name = "dgcOriginalText";
			this.dgcOriginalText.ReadOnly = true;
			this.dgcOriginalText.Resizable = DataGridViewTriState.True;
			// 
			// colLanguages
			// 
			this.colLanguages.DisplayStyle = DataGridViewComboBoxDisplayStyle.ComboBox;
			this.colLanguages.HeaderText = "Associated Languages";
			this.colLanguages.Name = "colLanguages";
			this.colLanguages.Resizable = DataGridViewTriState.True;
			this.colLanguages.SortMode = DataGridViewColumnSortMode.Automatic;
			this.colLanguages.Visible = false;
			this.colLanguages.Width = 140;
			// 
			// dgcText
			// 
			this.dgcText.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
			this.dgcText.DataPropertyName = "Text";
			dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.dgcText.DefaultCellStyle = dataGridViewCellStyle2;
			this.dgcText.HeaderText = "Displayed Text";
			this.dgcText.Name = "dgcText";
			this.dgcText.Resizable = DataGridViewTriState.False;
			this.dgcText.SortMode = DataGridViewColumnSortMode.Automatic;
			// 
			// dataGridViewCheckBoxColumn1
			// 
			this.dataGridViewCheckBoxColumn1.DataPropertyName = "IsSelected";
			this.dataGridViewCheckBoxColumn1.HeaderText = "Is Selected";
			this.dataGridViewCheckBoxColumn1.Name = "dataGridViewCheckBoxColumn1";
			// 
			// dataGridViewDisplayTextColumn1
			// 
			this.dataGridViewDisplayTextColumn1.DataPropertyName = "Text";
			dataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.dataGridViewDisplayTextColumn1.DefaultCellStyle = dataGridViewCellStyle3;
			this.dataGridViewDisplayTextColumn1.HeaderText = "Name";
			this.dataGridViewDisplayTextColumn1.Name = "dataGridViewDisplayTextColumn1";
			this.dataGridViewDisplayTextColumn1.Resizable = DataGridViewTriState.True;
			this.dataGridViewDisplayTextColumn1.SortMode = DataGridViewColumnSortMode.Automatic;
			// 
			// dataGridViewTextBoxColumn1
			// 
			this.dataGridViewTextBoxColumn1.DataPropertyName = "OriginalText";
			dataGridViewCellStyle4.Alignment = DataGridViewContentAlignment.MiddleCenter;
			this.dataGridViewTextBoxColumn1.DefaultCellStyle = dataGridViewCellStyle4;
			this.dataGridViewTextBoxColumn1.HeaderText = "Original Name";
			this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
			this.dataGridViewTextBoxColumn1.ReadOnly = true;
			this.dataGridViewTextBoxColumn1.Resizable = DataGridViewTriState.True;
			// 
			// EnumStatesEditor
			// 
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.Controls.Add(this.dgvMain);
			this.Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
			this.Name = "EnumStatesEditor";
			this.Size = new Size(407, 178);
			((ISupportInitialize)(this.dgvMain)).EndInit();
			this.ResumeLayout(false);
		}
		#endregion
		#region Methods
		public void SetContent(GenericSet<IEnumStatus> stateCollection, IEnumType referencedItem, bool singleSelection, ICharactersInfo charactersInfoController, int maxEditingLength)
		{
			CacheParameters(singleSelection, charactersInfoController, maxEditingLength);
			mEditableItems = new EditableItems(stateCollection, referencedItem);
		  mEditableItems.ListChanged += new ListChangedEventHandler(mEditableItems_ListChanged);
			InitBinding();
		}

		/// <summary>
		/// mIsLanguage and mLanguages must both be set before InitBinding, because InitBinding
		/// shows the combo column and uses mLanguages as its DataSource.
		/// </summary>
		public void SetContent(GenericSet<ILanguagePreferenceStatus> stateCollection, IPreference referencedItem, bool singleSelection, ICharactersInfo charactersInfoController, int maxEditingLength, IApplicationLanguages languages)
		{
			mIsLanguage = true;

			CacheParameters(singleSelection, charactersInfoController, maxEditingLength);
			mEditableItems = new EditableItems(stateCollection, referencedItem, languages);
			mEditableItems.ListChanged += new ListChangedEventHandler(mEditableItems_ListChanged);
			WrapLanguages(languages);
			InitBinding();
		
		}

		/// <summary>
		/// Assumes grid row i shows list item i, because it counts rows alongside the list instead
		/// of reading DataBoundItem. A row with no language gets read-only text, and also a
		/// read-only option cell in single-selection mode.
		/// </summary>
		private void DisableUnusedLanguageRows()
		{
			int index = 0;
			bool disable;
			foreach (EditableItem item in mEditableItems)
			{
				disable = item.ItemLanguageId == null;
				dgvMain["dgcText", index].ReadOnly = disable;
				// The option column is present only in single-selection mode.
				if (mSingleSelectionMode) dgvMain["dgcIsSelectedSingle", index].ReadOnly = disable;
				index++;
			}
		}

		/// <summary>
		/// The DTO in the grid's Tag is read by
		/// DatagridViewDisplayTextCell2.InitializeEditingControl each time a text cell starts
		/// editing, so it must be set before the first edit.
		/// </summary>
		private void CacheParameters(bool singleSelection, ICharactersInfo charactersInfoController, int maxEditingLength)
		{
			mSingleSelectionMode = singleSelection;
			dgvMain.Tag = new DisplayTextboxDto(charactersInfoController, maxEditingLength);
		}

		public void SetContent(GenericSet<IEnumStatus> stateCollection, IPreference referencedItem, bool singleSelection, ICharactersInfo charactersInfoController, int maxEditingLength)
		{
			CacheParameters(singleSelection, charactersInfoController, maxEditingLength);
			mEditableItems = new EditableItems(stateCollection, referencedItem);
			mEditableItems.ListChanged += new ListChangedEventHandler(mEditableItems_ListChanged);
			InitBinding();
		}

		private void mEditableItems_ListChanged(object sender, ListChangedEventArgs e)
		{
			 if (StatusChanged != null) StatusChanged(this, EventArgs.Empty);
		}




		/// <summary>
		/// Reports false before any SetContent call, when there is no list yet.
		/// </summary>
		public bool HasErrors { 
			get
			{
				if (mEditableItems == null) return false;
				return mEditableItems.HasErrors; 
			}
		}


		/// <summary>
		/// SetContent must have been called first, otherwise mEditableItems is null. Associated
		/// languages are not covered here, because the ItemLanguageId setter already wrote them to
		/// the statuses.
		/// </summary>
		public void ApplyChanges()
		{
			mEditableItems.ApplyChanges();
		}

		/// <summary>
		/// Each item's IsSelected setter raises PropertyChanged, so the grid refreshes and
		/// StatusChanged fires once per row.
		/// </summary>
		public void SelectAll()
		{
			mEditableItems.Select(true);
		}

		public void UnselectAll()
		{
			mEditableItems.Select(false);
		}

		/// <summary>
		/// Columns are addressed by position as laid out in InitializeComponent: 0 is the selection
		/// column and 2 is the language combo. The replacement option column keeps column 0's
		/// width. The DataSource is assigned last so that the bound columns are already configured.
		/// </summary>
		private void InitBinding()
		{
			dgvMain.AutoGenerateColumns = false;
			 if (mSingleSelectionMode)
			 {
				 DataGridViewOptionColumn col = new DataGridViewOptionColumn();
				 col.HeaderText = "Default Status";
				 col.DataPropertyName = "IsSelected";
				 col.Name = "dgcIsSelectedSingle";
				 col.DefaultCellStyle = new DataGridViewCellStyle();
				 col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
				 col.Width = dgvMain.Columns[0].Width;
				 dgvMain.Columns.RemoveAt(0);
				 dgvMain.Columns.Insert(0, col);
			 }

		
			 if (mIsLanguage)
			 {
				 DataGridViewComboBoxColumn comboColumn = dgvMain.Columns[2] as DataGridViewComboBoxColumn;
				 comboColumn.Visible = true;
				 comboColumn.DataPropertyName = "ItemLanguageId";
				 // The combo stores LanguageID into ItemLanguageId and shows Description. The
				 // FakeLanguage entry has a null ID, which gives the user a way to clear a row's
				 // language.
				 comboColumn.ValueMember = "LanguageID";
				 comboColumn.DisplayMember = "Description";
				 comboColumn.DataSource = mLanguages;
			 }

			dgvMain.DataSource = mEditableItems;

		
		}

	  /// <summary>
	  /// RowIndex &gt;= 0 leaves out header clicks. SingleSelect then clears IsSelected on every
	  /// other item.
	  /// </summary>
	  private void dgvMain_CellContentClick(object sender, DataGridViewCellEventArgs e)
		{
		
			if(mSingleSelectionMode)
			{
				if (e.ColumnIndex == 0 && e.RowIndex >= 0)
				{
					EditableItem editableItem = dgvMain.Rows[e.RowIndex].DataBoundItem as EditableItem;
					mEditableItems.SingleSelect(editableItem);			  
				}
			}
		}

	  /// <summary>
	  /// Copies the languages into a BindingList so it can serve as the combo's DataSource, and
	  /// appends a FakeLanguage as the "no language" choice.
	  /// </summary>
	  private void WrapLanguages(IApplicationLanguages languages)
		{
			mLanguages = new BindingList<IApplicationLanguage>();
			foreach (IApplicationLanguage language in languages)
			{
				mLanguages.Add(language);
			}
			mLanguages.Add(new FakeLanguage());
		}

		private void dgvMain_CellEndEdit(object sender, DataGridViewCellEventArgs e)
		{
			// Column 2 is the language combo. After it is edited, only that row's read-only state
			// is recomputed, using the same rule as DisableUnusedLanguageRows.
			if (e.ColumnIndex == 2)
			{
				bool disable = mEditableItems[e.RowIndex].ItemLanguageId == null;
				dgvMain["dgcText", e.RowIndex].ReadOnly = disable;
				if (mSingleSelectionMode) dgvMain["dgcIsSelectedSingle", e.RowIndex].ReadOnly = disable;
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			// The row lock is applied on the control's first paint rather than in SetContent, and
			// runs only in language mode.
			if (mIsLanguage && !mIsInitialized)
			{
				DisableUnusedLanguageRows();
				mIsInitialized = true;
			}
		}

		private void dgvMain_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
		{
			// In language mode, the first row's language cannot be changed from the grid.
			if (mIsLanguage && e.RowIndex == 0 && e.ColumnIndex == 2) e.Cancel = true;
		}

		private void dgvMain_DataError(object sender, DataGridViewDataErrorEventArgs e)
		{
			if (mIsLanguage)
			{
				// Any data error in language mode clears that row's language. Through the
				// ItemLanguageId setter this also empties Text and runs
				// EditableItems.ValidateLanguageIdSelection.
				mEditableItems[e.RowIndex].ItemLanguageId = null;
			}
		}

	#region Nested Types

		/// <summary>
		/// Wraps one status for binding. Name and selection are edited on copies, while
		/// ItemLanguageId reads and writes the status directly. Every setter raises
		/// PropertyChanged, which BindingList turns into ItemChanged.
		/// </summary>
		class EditableItem : INotifyPropertyChanged
		{
			#region Fields
			private IEnumStatus mStatus;
			private string mOriginalText;
			private bool mIsSelected;
			private string mText;
			private IApplicationLanguages mLanguages;

			/// <summary>
			/// Captured by the ItemLanguageId setter before each change, so that
			/// AbortItemLanguageIdEdit can restore the previous state.
			/// </summary>
			private string mOldLanguageIdValue = null;
			private string mOldText = null;
		  private bool mSuppressChangedEvents = false;

			#endregion
			#region Constructor
			/// <summary>
			/// Text starts as status.Name and IsSelected as status.IsSelected; a null status throws
			/// ArgumentNullException.
			/// </summary>
			public EditableItem(IEnumStatus status, string originalText)
			{
				if (status == null) throw new ArgumentNullException("status", "Parameter can't be null.");
				mStatus = status;
				mOriginalText = originalText;
				mText = status.Name;
				mIsSelected = status.IsSelected;
			}

			/// <summary>
			/// The languages are needed by the ItemLanguageId setter to look up a language's
			/// Description.
			/// </summary>
			public EditableItem(IEnumStatus status, string originalText, IApplicationLanguages languages)
				:this(status, originalText)
			{
				mLanguages = languages;
			}
			public EditableItem(ILanguagePreferenceStatus status, string originalText)
			{
				if (status == null) throw new ArgumentNullException("status", "Parameter can't be null.");
				mStatus = status;
				mOriginalText = originalText;
				mText = status.Name;
				mIsSelected = status.IsSelected;
			}

			#endregion
			#region Properties
			public bool IsSelected
			{
				get
				{
					return mIsSelected;
				}
				set
				{
					mIsSelected = value;
					OnPropertyChanged("IsSelected");
				}
			}

			public string Text
			{
				get
				{
					return mText;
				}
				set
				{
					mText = value;
					OnPropertyChanged("Text");
				}
			}

			public string OriginalText
			{
				get
				{
					return mOriginalText;
				}
			}

		  /// <summary>
		  /// Returns null for statuses that are not ILanguagePreferenceStatus, and the setter
		  /// ignores them. For language statuses the value goes straight into AssociatedLanguage,
		  /// and Text is replaced by that language's Description, or by null when the language is
		  /// cleared. "Text" is raised before "ItemLanguageId".
		  /// </summary>
		  public string ItemLanguageId
		  {
				get
				{
					ILanguagePreferenceStatus status = mStatus as ILanguagePreferenceStatus;
					if (status != null) return status.AssociatedLanguage;
					else return null;
				}
				set
				{
					ILanguagePreferenceStatus status = mStatus as ILanguagePreferenceStatus;
					if (status != null)
					{
						mOldLanguageIdValue = ItemLanguageId;
						mOldText = Text;
						status.AssociatedLanguage = value;
						if (value != null) Text = mLanguages[value].Description;
						if (value == null) Text = null;
						OnPropertyChanged("ItemLanguageId");
					}
				}
		  }

			#endregion

			#region Methods

			/// <summary>
			/// Writes back only Name and IsSelected.
			/// </summary>
			public void ApplyChanges()
			{
				mStatus.Name = Text;
				mStatus.IsSelected = IsSelected;
			}

			public bool IsLanguageItem
			{
				get
				{
					return (mStatus as ILanguagePreferenceStatus) != null;
				}
			}

			/// <summary>
			/// For a language item there are two errors: a language set with empty text, or no
			/// language while selected. For example, language "en" with text "" is an error, and so
			/// is a null language on a selected row. Any other item is in error only when its text
			/// is null or empty.
			/// </summary>
			public bool HasErrors
			{
				get
				{
					if (IsLanguageItem)
					{
						return (string.IsNullOrEmpty(Text) && ItemLanguageId != null) || 
							 (ItemLanguageId == null && IsSelected);
					}
					else return string.IsNullOrEmpty(Text);
				}
			}
			#endregion
			#region INotifyPropertyChanged Members

			protected void OnPropertyChanged(string propertyName)
			{
			  if (PropertyChanged != null && !mSuppressChangedEvents) PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
			}



			public event PropertyChangedEventHandler PropertyChanged;

			#endregion

			/// <summary>
			/// Text is restored first, but the ItemLanguageId setter then replaces it with the
			/// restored language's description, or null. The setter also raises ItemChanged again,
			/// so validation runs once more.
			/// </summary>
			internal void AbortItemLanguageIdEdit()
			{
				Text = mOldText;
				ItemLanguageId = mOldLanguageIdValue;
			}
		}

		/// <summary>
		/// Builds one EditableItem per status, in enumeration order. Each status is matched by
		/// index to the entry of referencedItem that supplies its original text, so both sequences
		/// must be in the same order and the second must be at least as long.
		/// </summary>
		class EditableItems : BindingList<EditableItem>
		{
			#region Constructors
			public EditableItems(GenericSet<IEnumStatus> stateCollection, IEnumType referencedItem)
			{
				int index = 0;
				IEnumStatus status;
				string originalText;

				foreach (IEnumStatus item in stateCollection)
				{
					status = item;
                    // For example, a state with Value 3 and Name "Open" shows "3, Open".
                    originalText = string.Concat(referencedItem.States[index].Value, ", ", referencedItem.States[index].Name);
					index++;
					base.Add(new EditableItem(status, originalText));

				}
			}

			public EditableItems(GenericSet<IEnumStatus> stateCollection, IPreference referencedItem)
			{
				int index = 0;
				IEnumStatus status;
				string originalText;

				foreach (IEnumStatus item in stateCollection)
				{
					status = item;
					originalText = referencedItem.PreferenceStatuses[index++].Name;
					base.Add(new EditableItem(status, originalText));

				}
			}

			public EditableItems(GenericSet<ILanguagePreferenceStatus> stateCollection, IPreference referencedItem, IApplicationLanguages languages)
			{
				int index = 0;
				ILanguagePreferenceStatus status;
				string originalText;

				foreach (ILanguagePreferenceStatus item in stateCollection)
				{
					status = item;
					originalText = referencedItem.PreferenceStatuses[index++].Name;
					base.Add(new EditableItem(status, originalText, languages));

				}
			}

			#endregion
			#region Methods
			/// <summary>
			/// Passing null, or an item that is not in the list, leaves every item unselected.
			/// </summary>
			public void SingleSelect(EditableItem selectedItem)
			{
				foreach (EditableItem item in Items)
				{
					item.IsSelected = item == selectedItem;
				}
			}

			public void ApplyChanges()
			{
				foreach (EditableItem item in Items)
				{
					item.ApplyChanges();
				}
			}

			public void Select(bool mode)
			{
				foreach (EditableItem item in Items)
				{
					item.IsSelected = mode;
				}
			}
			/// <summary>
			/// The list is in error when any item has an error, when two items share a language, or
			/// when a language item without a language comes before one that has a language. For
			/// example, [en, null, de] gives firstIndex 1 &lt; last 2, which is an error, while
			/// [en, de, null] passes.
			/// </summary>
			public bool HasErrors
			{
				get
				{
					List<string> associatedLanguageIdList = new List<string>();
					int firstIndex = -1;
					int lastLanguageItemWithLanguage = -1;
					int index = 0;
					foreach (EditableItem item in Items)
					{
						if (item.HasErrors) return true;
						if (item.IsLanguageItem)
						{
							if (item.ItemLanguageId != null)
							{
								if (associatedLanguageIdList.Contains(item.ItemLanguageId)) return true;
								associatedLanguageIdList.Add(item.ItemLanguageId);
								lastLanguageItemWithLanguage = index;
							}
							else if (firstIndex == -1) firstIndex = index;
						}
						index++;
					}
					if (firstIndex != -1 && firstIndex < lastLanguageItemWithLanguage) return true; else
					return false;
				}
			}
			/// <summary>
			/// The base call runs first, so the grid and StatusChanged see the change before
			/// validation may alter selections or revert it.
			/// </summary>
			protected override void OnListChanged(ListChangedEventArgs e)
			{
				base.OnListChanged(e);
				if (e.ListChangedType == ListChangedType.ItemChanged)
				{
					if (e.PropertyDescriptor.Name == "ItemLanguageId") ValidateLanguageIdSelection(e);
				}
			}


			/// <summary>
			/// Acts only when a language was cleared. If any row still has a language, the first
			/// such row becomes the only selected one. If none does, a message is shown and the
			/// edit is reverted. For example, clearing "en" in [en, null, null] is reverted.
			/// </summary>
			private void ValidateLanguageIdSelection(ListChangedEventArgs e)
			{
				EditableItem item = Items[e.NewIndex];
				if (item.ItemLanguageId != null) return;
 
				bool isAnyLanguageGiven = false;

				foreach (EditableItem currentItem in Items)
				{
					if (currentItem.ItemLanguageId != null)
					{
						isAnyLanguageGiven = true;
						break;
					}
				}

				if (isAnyLanguageGiven)
				{
					bool shouldBeTrue = true;
					foreach (EditableItem currentItem in Items)
					{
						if (shouldBeTrue && currentItem.ItemLanguageId != null)
						{
							currentItem.IsSelected = true;
							shouldBeTrue = false;
						}
						else currentItem.IsSelected = false;
					}
				}
				else
				{
					MessageBox.Show("At least one associated language must be defined.", "Associate language", 
						MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
					item.AbortItemLanguageIdEdit();
				}
			}	
			#endregion
		}

		public class DataGridViewOptionCell : DataGridViewCheckBoxCell
		{
			/// <summary>
			/// Draws a radio button instead of a checkbox: first the background, using the
			/// selection color when the cell is selected, then the border, then the glyph.
			/// </summary>
			protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates elementState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
			{

				if (this.DataGridView == null) return;
				
				// paint the selected background first
				if ((paintParts & DataGridViewPaintParts.Background) == DataGridViewPaintParts.Background)
				{
					SolidBrush backgroundbrush = new SolidBrush((elementState & DataGridViewElementStates.Selected) != 0 ?
						cellStyle.SelectionBackColor : cellStyle.BackColor);
					using (backgroundbrush)
					{
                        graphics.FillRectangle(backgroundbrush, cellBounds);
					}
				}

				// Now that we have a background, we can paint the borders.
				if ((paintParts & DataGridViewPaintParts.Border) ==
					 DataGridViewPaintParts.Border)
					this.PaintBorder(graphics, clipBounds, cellBounds, cellStyle,
						advancedBorderStyle);

				// paint the radio button to start with
				if ((paintParts & DataGridViewPaintParts.ContentForeground) != 0)
				{
					// The glyph's corner is placed 6 pixels up and left of the cell center; a cell
					// at Left 0 with Width 80 gives x = 34.
					int x = cellBounds.Left + cellBounds.Width / 2 - 6;
					int y = cellBounds.Top + cellBounds.Height / 2 - 6;
					Point radioButtonPosition = new Point(x, y);
					// value is unboxed to bool, so the bound IsSelected must supply one.
					System.Windows.Forms.VisualStyles.RadioButtonState state = GetState(elementState, (bool)value);
					RadioButtonRenderer.DrawRadioButton(graphics, radioButtonPosition, state);
				}
			}

			/// <summary>
			/// Read-only cells map to the Disabled states, selected cells to Hot, and all others to
			/// Normal; in each case value picks Checked or Unchecked.
			/// </summary>
			private System.Windows.Forms.VisualStyles.RadioButtonState GetState(DataGridViewElementStates elementState, bool value)
			{
				if ((elementState & DataGridViewElementStates.ReadOnly) == 0)
				{
					if ((elementState & DataGridViewElementStates.Selected) >
						 0) return value ? System.Windows.Forms.VisualStyles.RadioButtonState.CheckedHot :
							 System.Windows.Forms.VisualStyles.RadioButtonState.UncheckedHot;
					else return value ? System.Windows.Forms.VisualStyles.RadioButtonState.CheckedNormal :
							 System.Windows.Forms.VisualStyles.RadioButtonState.UncheckedNormal;
				}
				else
				{
					return value ? System.Windows.Forms.VisualStyles.RadioButtonState.CheckedDisabled :
						 System.Windows.Forms.VisualStyles.RadioButtonState.UncheckedDisabled;
				}
			}
		}

		/// <summary>
		/// Uses DataGridViewOptionCell as its cell template, so InitBinding's replacement column
		/// draws radio buttons.
		/// </summary>
		public class DataGridViewOptionColumn : DataGridViewColumn
		{
			public DataGridViewOptionColumn() : base(new DataGridViewOptionCell())
			{
			}

			public override object Clone()
			{
				DataGridViewOptionColumn c = base.Clone() as DataGridViewOptionColumn;
				return c;
			}
		}

		/// <summary>
		/// Edits with a DisplayTextbox configured from the DisplayTextboxDto stored in the grid's
		/// Tag.
		/// </summary>
		public class DatagridViewDisplayTextCell2 : DataGridViewTextBoxCell
		{
			public override System.Type EditType
			{
				get { return typeof(DisplayTextbox); }
			}

			public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
			{
				// Mono's text box cell puts its own text box in place of the DisplayTextbox; the grid
				// prepares the editor itself after this call there.
				if (System.Type.GetType("Mono.Runtime") == null)
					base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
				DisplayTextbox dispText = this.DataGridView.EditingControl as DisplayTextbox;
				DisplayTextboxDto dispDto = this.DataGridView.Tag as DisplayTextboxDto;
				dispText.CharactersController = dispDto.CharactersInfo;
				dispText.MaxLength = dispDto.MaxLength;
				dispText.PasswordType = 0;
				dispText.Text = (string)this.Value;
			}

			/// <summary>
			/// Uses the current row's index as the list index. When the editor text is empty, it
			/// sets an error on the cell for a row that requires text: every non-language row, and
			/// a language row that has a language. It throws when the grid is not bound to
			/// EditableItems.
			/// </summary>
			public override void DetachEditingControl()
			{
				DisplayTextbox dispText = this.DataGridView.EditingControl as DisplayTextbox;
				EditableItems items = this.DataGridView.DataSource as EditableItems;
				int index = this.DataGridView.CurrentRow.Index;
				if (items == null) throw new NullReferenceException("EditableItems not associated.");

				EditableItem item = items[index];
				bool currentCellShouldNotBeEmpty = item.ItemLanguageId != null;
				if (!item.IsLanguageItem) currentCellShouldNotBeEmpty = true;

				if (dispText.Text.Length == 0 && currentCellShouldNotBeEmpty)
					this.DataGridView.CurrentCell.ErrorText = "Text cannot be empty";
				else this.DataGridView.CurrentCell.ErrorText = null;

				base.DetachEditingControl();
			}
		}

		public class DataGridViewDisplayTextColumn2 : DataGridViewColumn
		{
			public DataGridViewDisplayTextColumn2() : base(new DatagridViewDisplayTextCell2())
			{
			}

			public override object Clone()
			{
				DataGridViewDisplayTextColumn2 c = base.Clone() as DataGridViewDisplayTextColumn2;
				return c;
			}
		}

		/// <summary>
		/// Used only as the last combo entry. Its null LanguageID and empty Description let a row's
		/// language be cleared.
		/// </summary>
		internal class FakeLanguage : IApplicationLanguage
		{
			public object Clone()
			{
				return new FakeLanguage();
			}

			#region IApplicationLanguage Members


			public string Description
			{
				get
				{
					return "";
				}
				set
				{
					
				}
			}

			public bool IsMaster
			{
				get { return false; }
			}

			public string LanguageID
			{
				get { return null; }
			}

			public IList<IApplicationSystemText> SystemTexts
			{
				get { return null; }
			}

			public IDictionary<int, IUserText> UserTexts
			{
				get { return null; }
			}

			public IUserText this[int id]
			{
				get
				{
					return null;
				}
				set
				{
					
				}
			}

			#endregion

			#region IApplicationText2 Members

			public int CountAllTexts
			{
				get { throw new Exception("The method or operation is not implemented."); }
			}

			public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationSystemText> ApplicationSystemTexts
			{
				get { throw new Exception("The method or operation is not implemented."); }
			}

			#endregion

			#region IApplicationText2 Members

			public IEnumerable<IUserText> ApplicationUserTexts
			{
				get { throw new Exception("The method or operation is not implemented."); }
			}

			#endregion

			#region IApplicationText2 Members

			

			public IApplicationSystemText GetSystemText(int index)
			{
				throw new Exception("The method or operation is not implemented.");
			}

			#endregion

			#region IEnumerable<KeyValuePair<int,IUserText>> Members

			public IEnumerator<KeyValuePair<int, IUserText>> GetEnumerator()
			{
				return null;
			}

			#endregion

			#region IEnumerable Members

			System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
			{
				return null;
			}

			#endregion

			public IApplicationSystemText GetSystemText(int capability, int textId)
			{
				return null;
			}

		}
		#endregion
}
#endregion

}
