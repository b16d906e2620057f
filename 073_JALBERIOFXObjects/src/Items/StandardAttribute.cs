/*
 * Standard attribute with an optional minimum and maximum. The six-argument constructor stores min
 * and max and marks them as set; the two- and four-argument forms chain to it with 0 and then
 * clear that mark, so their Min and Max read 0. A structure type gets one child StandardAttribute
 * per field, and LoadFields can later give those children defaults and bounds from XML. GetValue
 * converts the current value to one of a few numeric types or to string by way of its text form.
 */
using System;
using System.Xml;
using JALBERIO.Common.Items;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Objects;
namespace JALBERIO.FX.Objects.Items
{
    [Serializable]
    public class StandardAttribute : Attribute, IStandardAttribute
    {
        #region Constructors

        /// <summary>
        /// Visible and without FWInfo; the bounds end up unset, as with the four-argument form.
        /// </summary>
        public StandardAttribute(string name, JALBERIO.Common.Types.IType type)
            :
            this(name, type, true, null)
        { }

        /// <summary>
        /// The body runs after the chained constructor, so this false overrides the true set there.
        /// </summary>
        public StandardAttribute(string name, JALBERIO.Common.Types.IType type, bool visible, FWInfo fwInfo)
            :
            this(name, type, visible, fwInfo, 0.0f, 0.0f)
        { mbOverrideMinMax = false; }

        public StandardAttribute(string name, JALBERIO.Common.Types.IType type, bool visible, IFwInfo fwInfo, float min, float max)
            :
            base(name, visible, eAttributeType.Standard, type, fwInfo)
        {
            mbOverrideMinMax = true;
            mfMin = min;
            mfMax = max;


            // if the attribute is of type structure => create the fields
            if (type is IStructType)
            {
                int index = 0;
                // Starts from an empty field list so that each child's Index equals its position,
                // e.g. the third field gets Index 2.
                ClearFields();

                foreach (JALBERIO.Common.Types.IType fieldType in ((IStructType)(object)type).Fields)
                {
                    if (fieldType.HasDefault)
                    {
                        Object o = fieldType.Default;
                    }
                    // Children use the six-argument constructor, so their override flag is set and
                    // any bounds LoadFields gives them are returned by their Min and Max.
                    StandardAttribute attribute = new StandardAttribute(fieldType.FieldName, fieldType, visible, fwInfo, 0.0f, 0.0f);
                    attribute.Parent = this;
                    attribute.Index = index;
                    index++;
                    this.Fields.Add(attribute);
                }
            }
        }
        #endregion

        /// <summary>
        /// Expects one child element per field, named like the field, with optional DefaultValue,
        /// Min and Max elements; a missing element leaves that setting unchanged. Each entry in
        /// Fields must be a StandardAttribute or the loop's cast throws.
        /// </summary>
        public override void LoadFields(XmlNode xmlNode)
        {
            if (this.Fields != null)
            {
                foreach (StandardAttribute attribute in this.Fields)
                {
                    XmlNode fieldNode = xmlNode.SelectSingleNode(attribute.Name);

                    if (fieldNode != null)
                    {
                        XmlNode child = fieldNode.SelectSingleNode("DefaultValue");
                        // An empty DefaultValue element has no text child and is skipped.
                        if (child != null && child.FirstChild != null)
                        {
                            String defaultValue = child.FirstChild.Value;
                            attribute.SetDefault(defaultValue);
                        }
                        child = fieldNode.SelectSingleNode("Min");
                        if (child != null)
                        {
                            // Unlike DefaultValue, Min and Max are not checked for a text child,
                            // so an empty Min or Max element throws NullReferenceException.
                            String min = child.FirstChild.Value;
                            // Parsed with the invariant culture, matching the XML text regardless
                            // of the machine's decimal separator.
                            attribute.mfMin = Single.Parse(min, System.Globalization.CultureInfo.InvariantCulture);
                        }
                        child = fieldNode.SelectSingleNode("Max");
                        if (child != null)
                        {
                            String max = child.FirstChild.Value;
                            attribute.mfMax = Single.Parse(max, System.Globalization.CultureInfo.InvariantCulture);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Goes through text: the value is read as a float, formatted with ToString, and parsed
        /// back as T, with T chosen by its simple type name.
        /// </summary>
        public T GetValue<T>()
        {
            T val;
            val = default(T);

            // Any T outside the listed types reaches the ArgumentException below.
            String sT = typeof(T).Name;
            // A value of 12 gives "12", which parses as every listed type. A value of 2.5 makes
            // the integer parses throw FormatException, and 300 makes Byte.Parse throw
            // OverflowException.
            String s = this.Value.ToSingle().ToString();


            if (sT == typeof(System.Int32).Name)
            {
                val = (T)Convert.ChangeType(Int32.Parse(s), typeof(T));
            }
            else if (sT == typeof(System.Byte).Name)
            {
                val = (T)Convert.ChangeType(Byte.Parse(s), typeof(T));
            }
            else if (sT == typeof(System.Int16).Name)
            {
                val = (T)Convert.ChangeType(Int16.Parse(s), typeof(T));
            }
            else if (sT == typeof(System.Int64).Name)
            {
                val = (T)Convert.ChangeType(Int64.Parse(s), typeof(T));
            }
            else if (sT == typeof(System.Single).Name)
            {
                val = (T)Convert.ChangeType(Single.Parse(s), typeof(T));
            }
            else if (sT == typeof(System.Double).Name)
            {
                val = (T)Convert.ChangeType(Double.Parse(s), typeof(T));
            }
            else if (sT == typeof(System.String).Name)
            {
                val = (T)Convert.ChangeType(s, typeof(T));
            }
            else
            {
                throw new ArgumentException("Invalid type param T:Byte, Int16, Int32,Int64,Single,Double, String");
            }
            return val;
        }

        /// <summary>
        /// Returned by Min only when the override flag is set; LoadFields writes it directly on
        /// field children.
        /// </summary>
        private float mfMin;

        public float Min
        {
            get
            {
                // Without the override flag, both bounds read 0 whatever was stored.
                float min = 0;

                if (mbOverrideMinMax)
                {
                    min = mfMin;
                }
                return min;

            }
        }

        private float mfMax;

        public float Max
        {
            get
            {
                float max = 0;

                if (mbOverrideMinMax)
                {
                    max = mfMax;
                }
                return max;
            }
        }

        /// <summary>
        /// Set true by the six-argument constructor and reset to false by the four-argument one
        /// after chaining.
        /// </summary>
        private bool mbOverrideMinMax;
    }
}
