namespace JALBERIO.FX.UI.AppPointPlugIn
{
	using System;
	using System.Windows.Forms;
	using JALBERIO.FX.Applications;
	using JALBERIO.FX.Common;
	using JALBERIO.FX.Objects;
	using JALBERIO.FX.Profiles;
	using JALBERIO.Common.Types;
	using JALBERIO.UI.UserControls.TableDataGridView;

	using BaseItem = JALBERIO.FX.Common.BaseItem;

	/// <summary>
	/// A row of the application points grids, bound to a device application, a network or device item,
	/// an application object or an object output; its cells show the item in the AppPointGridCells order.
	/// </summary>
	public class TreeGridNode : JALBERIOGridRow
	{
		private string m_strToolTip = "";

		public TreeGridNode(TreeGridNode oParentNode, object oItem)
			: base(oParentNode, oItem)
		{
		}

		public new ExpandedStatus Expanded
		{
			get
			{
				switch (base.Expanded)
				{
					case JALBERIO.UI.UserControls.TableDataGridView.ExpandedStatus.Expanded:
						return ExpandedStatus.Expanded;
					case JALBERIO.UI.UserControls.TableDataGridView.ExpandedStatus.Collapsed:
						return ExpandedStatus.Collapsed;
				}
				return ExpandedStatus.None;
			}
		}

		public ItemTypes ItemType
		{
			get
			{
				if (BoundItem is DeviceApplication) return ItemTypes.DeviceApp;
				if (BoundItem is NetworkItem) return ItemTypes.NetworkItem;
				if (BoundItem is DeviceItem) return ItemTypes.DeviceItem;
				if (BoundItem is NativeObject) return ItemTypes.NativeObject;
				if (BoundItem is MacroObject) return ItemTypes.MacroObject;
				if (BoundItem is Output) return ItemTypes.ObjectOutput;
				return ItemTypes.Undefined;
			}
		}

		/// <summary>
		/// Network items are known by their point key, everything else by its key.
		/// </summary>
		public string ItemKey
		{
			get
			{
				switch (ItemType)
				{
					case ItemTypes.NetworkItem: return ((NetworkItem)BoundItem).PointKey;
					case ItemTypes.DeviceItem: return ((DeviceItem)BoundItem).Key;
					case ItemTypes.DeviceApp: return ((DeviceApplication)BoundItem).Key;
					case ItemTypes.NativeObject:
					case ItemTypes.MacroObject: return ((AppObject)BoundItem).Key;
					case ItemTypes.ObjectOutput: return ((Output)BoundItem).Key;
				}
				return null;
			}
		}

		public string ItemName
		{
			get
			{
				switch (ItemType)
				{
					case ItemTypes.NetworkItem:
					case ItemTypes.DeviceItem: return ((BaseItem)BoundItem).Name;
					case ItemTypes.DeviceApp: return ((DeviceApplication)BoundItem).Name;
					case ItemTypes.NativeObject:
					case ItemTypes.MacroObject: return ((AppObject)BoundItem).UserName;
					case ItemTypes.ObjectOutput: return ((Output)BoundItem).Name;
				}
				return "";
			}
		}

		/// <summary>
		/// The name with the names of the items it belongs to: a field after its struct, an output after its
		/// object ("SupplyTemp.Value").
		/// </summary>
		public string FullItemName
		{
			get
			{
				TreeGridNode oParent = (TreeGridNode)ParentNode;
				if (oParent != null && (IsFieldItem() || ItemType == ItemTypes.ObjectOutput))
					return oParent.FullItemName + "." + ItemName;
				return ItemName;
			}
		}

		public IType ItemDataType
		{
			get
			{
				if (BoundItem is BaseItem) return ((BaseItem)BoundItem).Type;
				if (BoundItem is Output) return ((Output)BoundItem).Type;
				return null;
			}
		}

		public IType ItemTypeOverride
		{
			get
			{
				if (BoundItem is BaseItem) return ((BaseItem)BoundItem).TypeOverride;
				return null;
			}
		}

		public JALBERIO.Common.Items.eDirection Direction
		{
			get
			{
				if (BoundItem is BaseItem) return ((BaseItem)BoundItem).Direction;
				if (BoundItem is Output) return JALBERIO.Common.Items.eDirection.Output;
				return JALBERIO.Common.Items.eDirection.Undefined;
			}
		}

		public string ToolTip
		{
			get { return m_strToolTip; }
			set
			{
				m_strToolTip = value;
				if (Cells.Count > (int)AppPointGridCells.Name)
					Cells[(int)AppPointGridCells.Name].ToolTipText = value;
			}
		}

		public bool IsPermanent()
		{
			return BoundItem is NetworkCP || BoundItem is DeviceCP;
		}

		/// <summary>
		/// A device CP that takes its value from no other item.
		/// </summary>
		public bool IsExplicitCP()
		{
			return BoundItem is DeviceCP && ((DeviceCP)BoundItem).Source == null;
		}

		public bool IsFieldItem()
		{
			return BoundItem is BaseItem && ((BaseItem)BoundItem).IsFieldItem;
		}

		public bool IsScheduler()
		{
			IType oType = ItemDataType;
			return oType is JALBERIO.Common.Types.Type && AppPointPlugInSvr.IsScheduler((JALBERIO.Common.Types.Type)oType);
		}

		public bool IsEnumType()
		{
			return ItemDataType is IEnumType;
		}

		/// <summary>
		/// A leaf point: no struct, no device application or object row.
		/// </summary>
		public bool IsPoint()
		{
			if (ItemType == ItemTypes.ObjectOutput) return true;
			if (ItemType != ItemTypes.NetworkItem && ItemType != ItemTypes.DeviceItem) return false;
			return !(ItemDataType is IStructType) || IsScheduler();
		}

		/// <summary>
		/// Fills the type list of the Type cell with the types the item may take; the cell's value is the item of
		/// the current type (Mono's cell shows its value's text and maps it through no ValueMember).
		/// </summary>
		public void LoadAvailableTypeList()
		{
			DataGridViewComboBoxCell oCell = Cells.Count > (int)AppPointGridCells.Type ? Cells[(int)AppPointGridCells.Type] as DataGridViewComboBoxCell : null;
			if (oCell == null)
				return;
			oCell.Items.Clear();
			string strCurrent = ItemDataType == null ? null : ItemDataType.NumericID.ToString();
			SnvtItem oCurrent = null;
			ITypeInfoList oTypes = BoundItem is BaseItem ? ((BaseItem)BoundItem).AvailableTypes : null;
			if (oTypes != null)
			{
				foreach (ITypeInfo oTypeInfo in oTypes)
				{
					oCell.Items.Add(new SnvtItem(oTypeInfo.Id.ToString()));
					if (oTypeInfo.Id.ToString() == strCurrent)
						oCurrent = (SnvtItem)oCell.Items[oCell.Items.Count - 1];
				}
			}
			if (oCurrent == null && strCurrent != null)
				oCell.Items.Add(oCurrent = new SnvtItem(strCurrent));
			oCell.Value = oCurrent;
		}

		/// <summary>
		/// Shows the value of the item with the state names of the given enum type (of the item's own type
		/// when null).
		/// </summary>
		public void UpdateEnumName(EnumType oEnumType)
		{
			if (oEnumType == null)
				oEnumType = ItemDataType as EnumType;
			IValue oValue = ((BaseItem)BoundItem).Value;
			if (oEnumType == null || !(oValue is IEnumValue) || Cells.Count <= (int)AppPointGridCells.Value)
				return;
			int nValue = ((IEnumValue)oValue).ToNumeric();
			foreach (IState oState in oEnumType.States)
			{
				if (oState.Value == nValue)
					Cells[(int)AppPointGridCells.Value].Value = oState.ToString();
			}
		}

		/// <summary>
		/// Whether the item's value keeps its state under the new enum type: MissingValue when no state has
		/// its value, MissingName when the state has another name.
		/// </summary>
		public CheckEnumValueAfterTypeOverrideRetValues CheckEnumValueAfterTypeOverride(EnumType oNewEnumType)
		{
			IEnumValue oValue = ((BaseItem)BoundItem).Value as IEnumValue;
			if (oValue == null)
				return CheckEnumValueAfterTypeOverrideRetValues.Undefined;
			int nValue = oValue.ToNumeric();
			foreach (IState oState in oNewEnumType.States)
			{
				if (oState.Value == nValue)
				{
					if (oState.Name != oValue.ToState().Name)
						return CheckEnumValueAfterTypeOverrideRetValues.MissingName;
					return CheckEnumValueAfterTypeOverrideRetValues.Ok;
				}
			}
			return CheckEnumValueAfterTypeOverrideRetValues.MissingValue;
		}

		/// <summary>
		/// Shows the bound item's current state in the cells.
		/// </summary>
		public new void Refresh()
		{
			if (DataGridView != null)
				((TreeGrid)DataGridView.Parent).RefreshRow(this);
			base.Refresh();
		}
	}
}
