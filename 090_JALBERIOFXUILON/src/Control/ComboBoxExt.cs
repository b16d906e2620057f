/*
 * A combo box whose entries are key/description pairs. AddItem wraps each pair in a ComboBoxItem,
 * and ComboBoxItem.ToString returns the description, so the list shows descriptions while the
 * caller keeps the keys.
 */
using System.Windows.Forms;

namespace JALBERIO.FX.UI.LON.Control
{
	public class ComboBoxExt : ComboBox
	{
		public ComboBoxExt()
		{
		}

		/// <summary>Add a new item with a key and description</summary>
		/// <param name="key">key value</param>
		/// <param name="description">displayed string</param>
		/// <returns></returns>
		public int AddItem(string key, string description)
		{
			ComboBoxItem item = new ComboBoxItem(key, description);
			return this.Items.Add(item);
		}

		public new ComboBoxItem SelectedItem
		{
			get
			{
				return (ComboBoxItem)base.SelectedItem;
			}
			set
			{
				ComboBoxItem currentItem = null;
				for (int i = 0; i < Items.Count; i++)
				{
					currentItem = (ComboBoxItem)Items[i];
					// The loop selects any item whose key matches or whose description matches,
					// and it doesn't stop at the first hit, so the last match wins. For example,
					// with items (A,"x") and (B,"y") and value (A,"y"), item B ends up selected.
					// If nothing matches, the selection stays as it was.
					if (currentItem.Key == value.Key)
					{
						base.SelectedItem = currentItem;
					}
					if (currentItem.Description == value.Description)
					{
						base.SelectedItem = currentItem;
					}
				}
			}
		}
	}

	public class ComboBoxItem
	{
		private string _description;
		private string _key;


		public ComboBoxItem()
		{
		}

		public ComboBoxItem(string key, string description)
		{
			_description = description;
			_key = key;
		}

		public string Key
		{
			get { return _key; }
			set { _key = value; }
		}

		public string Description
		{
			get { return _description; }
			set { _description = value; }
		}

		public override string ToString()
		{
			return _description;
		}
	}
}
