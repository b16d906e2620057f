/*
 * Enum converter that shows each member by its DescriptionAttribute text and filters the drop-down
 * list by VisibilityAttribute conditions. Display maps a value to its description. Parsing maps a
 * description back to the member name before the base EnumConverter reads it. The standard values
 * list is exclusive, so the grid offers only the members that GetStandardValues returns. Those
 * depend on the Signaled state of conditions looked up in the EditableUnit's ConditionStore.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Reflection;

namespace JALBERIO.Skin.Core
{
    public class SkinEnumConverter : EnumConverter
    {
        public SkinEnumConverter(Type t)
            : base(t)
        {
        }

        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            // With a context, the enum type comes from the property descriptor rather than the
            // constructor argument. Text that matches no description is passed on unchanged, so
            // plain member names still parse.
            string name = GetEnumName(context != null ? context.PropertyDescriptor.PropertyType : EnumType, value.ToString());
            return base.ConvertFrom(context, culture, name);
        }

        public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
        {
            if (context != null)
            {
                if (value == null)
                {
                    return "***";
                }

                Type enumType = context.PropertyDescriptor.PropertyType;

                // Values outside the enum, such as 7 for an enum with members 0 to 2, display as
                // "7 (unknown)" instead of failing.
                if (Enum.IsDefined(enumType, value))
                {
                    return GetEnumDescription(value);
                }
                else
                {
                    return value.ToString() + " (unknown)";
                }
            }

            return base.ConvertTo(context, culture, value, destinationType);
        }

        public override Boolean GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        public override Boolean GetStandardValuesExclusive(ITypeDescriptorContext context)
        {
            return true;
        }

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            Type t = context.PropertyDescriptor.PropertyType;
            FieldInfo[] infos = t.GetFields();

            ArrayList values = new ArrayList();
            foreach (FieldInfo fi in infos)
            {
                bool include = false;
                // Apply visibility attribute here.
                if (fi.IsDefined(typeof(VisibilityAttribute), false))
                {
                    VisibilityAttribute v = (VisibilityAttribute)fi.GetCustomAttributes(typeof(VisibilityAttribute), false)[0];
                    EditableUnit unit = (EditableUnit)context.Instance;
                    // Find the referenced item
                    bool cond = unit.ConditionStore.FromName(v.Condition).Signaled;
                    include = v.Include(cond);
                }
                else
                {
                    include = true;
                }

                // GetFields also returns the enum's public instance field value__, and
                // Enum.IsDefined by name filters it out.
                if ((include) && (Enum.IsDefined(t, fi.Name)))
                {
                    // For a static enum field the instance argument is ignored, so this yields the
                    // member's value.
                    values.Add(fi.GetValue(context.Instance));
                }
            }


            // ToArray(t) builds an array typed as the enum rather than object[].
            Array array = values.ToArray(t);
            return new StandardValuesCollection((ICollection)array);
        }

        private string GetEnumDescription(object value)
        {
            FieldInfo fi = value.GetType().GetField(value.ToString());
            DescriptionAttribute[] attributes = (DescriptionAttribute[])(fi.GetCustomAttributes(typeof(DescriptionAttribute), false));

            // Only the first DescriptionAttribute is used; without one, the member name is shown.
            if (attributes.Length > 0)
            {
                return attributes[0].Description;
            }
            else
            {
                return value.ToString();
            }
        }

        /// <summary>
        /// Searches the fields in order for a matching description, and the first match wins. When
        /// nothing matches, the input comes back as given.
        /// </summary>
        private string GetEnumName(Type value, string description)
        {
            FieldInfo[] infos = value.GetFields();
            foreach (FieldInfo fi in infos)
            {
                DescriptionAttribute[] attributes = (DescriptionAttribute[])(fi.GetCustomAttributes(typeof(DescriptionAttribute), false));
                if (attributes.Length > 0 && attributes[0].Description == description)
                {
                    return fi.Name;
                }
            }
            return (description);
        }
    }
}
