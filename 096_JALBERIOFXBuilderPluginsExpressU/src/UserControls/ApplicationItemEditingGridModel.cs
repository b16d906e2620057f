/*
 * Shows the application template's permanent network items in a tree grid with their name, value
 * and unit of measure. The constructor filters the items by conditions: without a mechanical
 * selector it keeps items that have no condition keyed on them, and with one it keeps only items
 * that do. Each kept item becomes a top-level row, and struct items add their fields recursively
 * as child rows. GetValueItemValue turns an item's value into display text, into a calendar image
 * for date-picker structs, or into an empty string.
 */
using JALBERIO.Common;
using JALBERIO.Common.Application;
using JALBERIO.Common.Conditions;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Utilities.Collections.Generics;
using System;
using System.Collections.Generic;
using System.Drawing;
using JALBERIO.FXBuilder.Plugins.Express.Server;
using JALBERIO.Utilities.Generics;
using System.Windows.Forms;


namespace JALBERIO.FXBuilder.Plugins.Express.UI.UserControls
{
	 class ApplicationItemEditingGridModel : BaseGridModel
	{
		 /// <summary>
		 /// Static, so the calendar image is loaded once from the resource and shared by every
		 /// instance.
		 /// </summary>
		 private static Image m_calendarImage = Image.FromHbitmap(Resource1.img_calendar.GetHbitmap());

		 private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INetworkItem> m_Items;

		 /// <summary>
		 /// With a mechanical selector the column count is 2, so the unit column is left out
		 /// although three headers are passed.
		 /// </summary>
		 public ApplicationItemEditingGridModel(bool mechanicalSelector, ExpressContext oContext, JALBERIOGrid oGrid)
			 : base(oContext, oGrid, mechanicalSelector ? 2 : 3, new string[]{"Point Name", "Value", "Unit Of Measure"},
			 new int[]{ 200, 250, 60 })
		 {

			 IApplicationTemplate oAppTemplate = oContext.ApplicationTemplate;
			 JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INetworkItem> readOnlyNetworkItems = oAppTemplate.NetworkProfile.PermanentItems;
			 IConditionContainer conditions = oAppTemplate.Conditions;

			 List<INetworkItem> lstNewItems = new List<INetworkItem>();

			 if (!mechanicalSelector)
			 {
				 foreach (INetworkItem oItem in readOnlyNetworkItems)
				 { 
					 // When there are no conditions, every permanent item counts as unconditioned
					 // and is kept.
					 if ((conditions == null) || !conditions.FindConditionByKey(oItem))
					 {
							 lstNewItems.Add(oItem);
					 }
				 }
			 }
			 else if (conditions != null)
			 {
				 foreach (INetworkItem oItem in readOnlyNetworkItems)
				 {
					 if (conditions.FindConditionByKey(oItem))
					 {
						 lstNewItems.Add(oItem);
					 }
				 }
			 }
			 m_Items = new ReadOnlyList<INetworkItem>(lstNewItems);
			 foreach (INetworkItem oItem in m_Items)
			 {
				 pAddGridRows(null, oItem);
			 }
		 }

		 public override JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
		 {
			 JALBERIOGridCellStyle cellStyle = base.GetCellStyle(oJALBERIOGridRow, column);

			 switch (column)
			 {
				 // The value column looks editable but stays read-only.
				 case 1:
					 {
						 SetEditableStyle(cellStyle);
						 cellStyle.ReadOnly = true;
						 cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
					 }
					 break;
				 case 2:
					 cellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
					 break;
			 }

			 return cellStyle;
		 }

		 public override DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
		 {
			 DataGridViewCell cell = null;
			 IItem item = oJALBERIOGridRow.BoundItem as IItem;
			 if (column == 0)
			 {
				 cell = new JALBERIOTreeGridCell();
			 }
			 else if (column == 1 && item.Type.TypeInfo.EditingType == eEditingType.DatePicker)
			 {
				 cell = new DataGridViewImageCell();
				 (cell as DataGridViewImageCell).ImageLayout = DataGridViewImageCellLayout.Normal;
			 }
			 else
			 {
				 cell = new DataGridViewTextBoxCell();
			 }
			 return cell;
		 }

		 public override object GetValue(JALBERIOGridRow oJALBERIOGridRow, int column)
		 {
			 IItem item = oJALBERIOGridRow.BoundItem as IItem;
			 object oReturnedValue = null;

			 switch (column)
			 {
				 case 0:
					 oReturnedValue = item.Name;
					 break;
				 case 1:
					 oReturnedValue = GetValueItemValue(item);
					 break;
				 case 2:
					 // Only numeric values carry a unit, and every other value shows an empty
					 // unit.
					 if (item.Value is INumericValue)
					 {
						 oReturnedValue = (item.Value as INumericValue).Unit.Label;
					 }
					 else
					 {
						 oReturnedValue = "";
					 }
					 break;
			 }

			 return oReturnedValue;
		 }

		 public override void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
		 {
			 // Only the value cell is rewritten, plus the unit cell when that column exists; the
			 // name is left as it is.
			 oJALBERIOGridRow.Cells[1].Value = GetValue(oJALBERIOGridRow, 1);
			 if( GetColumnCount() > 2)
			 {
				 oJALBERIOGridRow.Cells[2].Value = GetValue(oJALBERIOGridRow, 2);
			 }
		 }

		public static object GetValueItemValue(IItem oAppItem)
		{
			object valueToReturn = null;
			if (!(oAppItem.Value is IStructValue))
			{
				// With a type override, the value's raw enum state number is looked up among the
				// override's states, so a value of 2 displays the text of the override state whose
				// Value is 2.
				if (oAppItem.TypeOverride != null)
				{
					int value = (oAppItem.Value as IEnumValue).ToState().Value;
					IEnumType enumerationType =  oAppItem.TypeOverride as IEnumType;
					IState state = enumerationType.States.Find(st => st.Value == value);
					valueToReturn = state.ToString();
				}
				else
				{
					valueToReturn = oAppItem.Value.ToString();
				}
			}
			else if (oAppItem.Type.TypeInfo.EditingType == eEditingType.DatePicker)
			{
				valueToReturn = m_calendarImage;
			}
			else
			{
				valueToReturn = "";
			}

			return valueToReturn;
		}

		 /// <summary>
		 /// Depth-first: each struct field is added under its parent row, in field order, before
		 /// the next sibling.
		 /// </summary>
		 private void pAddGridRows(JALBERIOGridRow oParentRow, IItem boundItem)
		 {
			 JALBERIOGridRow row = m_Grid.AddRow(oParentRow, boundItem);
			 if (boundItem.Type is IStructType)
			 {
				 IStructItem structItem = boundItem as IStructItem;
				 for (int n = 0; n < structItem.Fields.Count; n++)
				 {
					 IItem pItem = structItem.Fields[n];
					 pAddGridRows(row, pItem);
				 }
			 }
		 }
	}
}
