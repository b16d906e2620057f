/*
 * Base for configured object attributes: it keeps an attribute type and a default value, fills
 * defaults from XML field nodes, builds values from text through the item's IType, and keeps the
 * firmware raw buffer sized to the type whenever the type changes.
 */
using System;
using System.ComponentModel;
using System.Xml;

using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Objects;
using JALBERIO.FX.Common;

namespace JALBERIO.FX.Objects.Items
{
	/// <summary>
	/// Base class for object attributes.
	/// </summary>
	[Serializable]
	public abstract class Attribute : ObjectItem, IAttribute
	{
		protected IValue	moDefValue;

		private eAttributeType m_AttType;

		public Attribute(string name, bool visible) : this(name, visible, eAttributeType.None, null, null)
		{
		}

		public Attribute(string name, bool visible, eAttributeType oAttType, FWInfo fwInfo) : this(name, visible, oAttType, null, fwInfo)
		{
		}

        public Attribute(string name, bool visible, eAttributeType oAttType, IType type, IFwInfo fwInfo) : base(name, type, visible, fwInfo, false, name)
		{
			m_AttType = oAttType;
		}

		/// <summary>
		/// Reads defaults only for fields that already exist in base.Fields, so an XML child with
		/// no matching field is ignored; the foreach casts each field to Attribute.
		/// </summary>
		public virtual void LoadFields(XmlNode xmlNode)
		{
			if (base.Fields != null)
			{
				string sVal;
				foreach (Attribute field in base.Fields)
				{
					XmlNode nodeField = xmlNode.SelectSingleNode(field.Name);
					if (nodeField != null)
					{
						XmlNode nodeVal = nodeField.SelectSingleNode("DefaultValue");
						if (nodeVal != null && nodeVal.FirstChild != null)
						{
							// Only the first child node's text is read; an empty DefaultValue
							// element keeps the current default.
							sVal = nodeVal.FirstChild.Value;
							field.SetDefault(sVal);
						}
					}
				}
			}
		}

		public void SetDefault()
		{
			moDefValue = base.Type.GetDefault();

			base.Value = moDefValue;
		}

		/// <summary>
		/// Null text leaves both the default and the current value unchanged. For an IEnumType the
		/// text must be an integer: "2" becomes int 2 before CreateValue, and any other text makes
		/// int.Parse throw.
		/// </summary>
		public void SetDefault(string val)
		{
			object varVal = val;
			if (val != null)
			{
				if (base.Type is IEnumType)
					varVal = int.Parse(val);
				moDefValue = base.Type.CreateValue(varVal);
				base.Value = moDefValue;
			}
		}

		/// <summary>
		/// Parses the text the same way as SetDefault(string) but sets only the current value, so
		/// DefaultValue keeps its earlier default.
		/// </summary>
		public virtual void SetValue(string val)
		{
			object varVal = val;
			if (val != null)
			{
				if (base.Type is IEnumType)
					varVal = int.Parse(val);

				base.Value = base.Type.CreateValue(varVal);
			}
		}

		#region BaseItem overrides
		/// <summary>
		/// Attribute direction
		/// </summary>
		public override eDirection Direction	{	get	{	return eDirection.Undefined;	}	}
		/// <summary>
		/// Attribute items are permanent
		/// </summary>
		public override bool IsPermanent		{	get	{	return true;	}	}
		/// <summary>
		/// Category of the item
		/// </summary>
		public override eItemCategory ItemCategory	{	get	{	return eItemCategory.Attribute;	}	}

		/// <summary>
		/// Runs after the base has stored the new type. SetSize replaces the raw array, so any
		/// bytes held before are dropped. With KeepFloatType the size is fixed at 4 whatever the
		/// type length. Otherwise a type of length 2 on a 4-byte buffer resizes it to 2, and equal
		/// lengths keep the buffer as it is.
		/// </summary>
		protected override void DoSetType(IType oType)
		{
			base.DoSetType(oType);

			if (this.KeepFloatType)
			{
				FWInfo.SetSize(4);
				return;
			}

			if (FWInfo.Raw.Length != oType.Length)
				FWInfo.SetSize((byte)oType.Length);
		}

		/// <summary>
		/// Flag to keep float type
		/// </summary>
		protected virtual bool KeepFloatType {	get	{return false;}	}

		#endregion

		#region IAttribute members

        public virtual byte[] GetRawValue()
		{
            return Converter.ValueToRaw( (IItem) this, true);
		}

		/// <summary>
		/// Default value of the atribute
		/// </summary>
		public virtual IValue DefaultValue	{	get	{	return moDefValue;		}	}

		/// <summary>
		/// Type of attribute
		/// </summary>
		public virtual eAttributeType AttributeType {	get	{	return m_AttType;	}}

		#endregion
	}
}
