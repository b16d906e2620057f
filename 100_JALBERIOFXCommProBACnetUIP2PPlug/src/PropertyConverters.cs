using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Globalization;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Shows the property list of an object as an expandable row without text of its own.
    /// </summary>
    internal class PropertyCollectionConverter : ExpandableObjectConverter
    {
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destType)
        {
            if (destType == typeof(string) && value is DetailsCollection)
                return String.Empty;

            return base.ConvertTo(context, culture, value, destType);
        }
    }

    /// <summary>
    /// Shows a property row as its value text.
    /// </summary>
    internal class PropertyInfoConverter : ExpandableObjectConverter
    {
        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destType)
        {
            if (destType == typeof(string) && value is PropertyInfoDetails)
                return ((PropertyInfoDetails)value).Value;

            return base.ConvertTo(context, culture, value, destType);
        }
    }

    /// <summary>
    /// An editor that offers no edit, so the read-only collection row shows no "..." button.
    /// </summary>
    internal class FakeEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return UITypeEditorEditStyle.None;
        }
    }
}
