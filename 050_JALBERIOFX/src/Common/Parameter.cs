/*
 * Represents a named, typed parameter item that can carry nested parameters, a reference string
 * and a global key. When it is built with a struct type, the constructor expands each struct field
 * into a child Parameter, and does so recursively, so the item tree mirrors the type. GetValue
 * reads the current value back as a chosen primitive or as a string. ParameterType maps the type
 * to Integer, Float or Enumeration for editing. Nested parameters start null and are attached
 * afterwards through SetNestedParams.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using JALBERIO.Common.Items;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Common
{
    [Serializable]
    internal class Parameter : BaseItem, IParameter
    {
        #region members
        /// <summary>
        /// Whether the parameter may be changed from the display; it is fixed at construction and
        /// copied to every generated struct field.
        /// </summary>
        private bool mbDisplayChangeable;
        /// <summary>
        /// Stays null until SetNestedParams is called, so callers test NestedParameters for null
        /// before using it.
        /// </summary>
        private IList<IParameter> m_NestedParams;
        private string m_reference = "";
        private string m_GlobalKey = "";
        #endregion

        #region constructor
        public Parameter(string name, IType type, bool dispChangeable)
            : base(name, type)
        {
            mbDisplayChangeable = dispChangeable;
            if (type is IStructType)
            {
                pCreateFields(type);
            }
            m_NestedParams = null;
        }
        #endregion

        #region public methods
        /// <summary>
        /// Stores the given list itself; a null argument clears the nested parameters.
        /// </summary>
        public void SetNestedParams(IList<IParameter> @params)
        {
            m_NestedParams = @params;
        }

        /// <summary>
        /// Renders the value in single-precision form as a string, then parses that string into T;
        /// when T is string, the value's own ToString is used instead.
        /// </summary>
        public T GetValue<T>()
        {
            T oResult = default(T);
            string sTypeName = typeof(T).Name;
            string sValue = this.Value.ToSingle().ToString();

            // Types are matched by their short Name, so only the seven listed types are accepted;
            // any other T throws ArgumentException.
            if (sTypeName == typeof(int).Name)
            {
                // NumberStyles.Float lets int and long accept exponent notation, such as 1E+07, in
                // the float rendering.
                oResult = (T)Convert.ChangeType(int.Parse(sValue, NumberStyles.Float), typeof(T));
            }
            else if (sTypeName == typeof(byte).Name)
            {
                oResult = (T)Convert.ChangeType(byte.Parse(sValue), typeof(T));
            }
            else if (sTypeName == typeof(short).Name)
            {
                oResult = (T)Convert.ChangeType(short.Parse(sValue), typeof(T));
            }
            else if (sTypeName == typeof(long).Name)
            {
                oResult = (T)Convert.ChangeType(long.Parse(sValue, NumberStyles.Float), typeof(T));
            }
            else if (sTypeName == typeof(float).Name)
            {
                oResult = (T)Convert.ChangeType(float.Parse(sValue), typeof(T));
            }
            else if (sTypeName == typeof(double).Name)
            {
                oResult = (T)Convert.ChangeType(double.Parse(sValue), typeof(T));
            }
            else if (sTypeName == typeof(string).Name)
            {
                oResult = (T)Convert.ChangeType(this.Value.ToString(), typeof(T));
            }
            else
            {
                throw new ArgumentException("Invalid type param T:Byte, Int16, Int32,Int64,Single,Double, String");
            }
            return oResult;
        }
        #endregion

        #region public members
        public string Reference
        {
            get { return m_reference; }
            set { m_reference = value; }
        }

        public IList<IParameter> NestedParameters
        {
            get { return m_NestedParams; }
        }

        /// <summary>
        /// A type with NumericID 4004 is always Integer. Otherwise the editing type decides: a
        /// numeric type is Integer only when its B_Coef is exactly zero, and any other editing type
        /// falls back to Float.
        /// </summary>
        public ePropertyType ParameterType
        {
            get
            {
                ePropertyType eType = ePropertyType.Float;
                if (base.Type.NumericID == 4004)
                {
                    eType = ePropertyType.Integer;
                }
                else
                {
                    switch (this.Type.TypeInfo.EditingType)
                    {
                        case eEditingType.Enum:
                            eType = ePropertyType.Enumeration;
                            break;
                        case eEditingType.Numeric:
                            // Assumes that a type whose editing type is Numeric implements
                            // INumericType; otherwise the cast throws.
                            if (((INumericType)base.Type).B_Coef == 0d)
                            {
                                eType = ePropertyType.Integer;
                            }
                            else
                            {
                                eType = ePropertyType.Float;
                            }
                            break;
                        default:
                            eType = ePropertyType.Float;
                            break;
                    }
                }
                return eType;
            }
        }

        public bool DisplayChangeable
        {
            get { return mbDisplayChangeable; }
        }

        public string GlobalKey
        {
            get { return m_GlobalKey; }
            set { m_GlobalKey = value; }
        }

        /// <summary>
        /// Parameters report no direction, are always permanent and belong to the Parameter
        /// category.
        /// </summary>
        public override eDirection Direction
        {
            get { return eDirection.Undefined; }
        }

        public override bool IsPermanent
        {
            get { return true; }
        }

        public override eItemCategory ItemCategory
        {
            get { return eItemCategory.Parameter; }
        }
        #endregion

        #region helper methods
        /// <summary>
        /// Rebuilds the child list. It clears any existing fields, then adds one Parameter per
        /// struct field with a 0-based Index, this item as Parent and a fixed type. Struct-typed
        /// fields expand further through their own constructor.
        /// </summary>
        private void pCreateFields(IType type)
        {
            int iIndex = 0;
            IStructType oStructType = (IStructType)type;
            if (base.Fields != null)
            {
                base.Fields.Clear();
            }

            Parameter oField;
            foreach (IType oFieldType in oStructType.Fields)
            {
                oField = new Parameter(oFieldType.FieldName, oFieldType, mbDisplayChangeable);
                oField.HasFixedType = true;
                oField.Parent = this;
                oField.Index = iIndex;
                iIndex++;
                base.Fields.Add(oField);
            }
        }
        #endregion
    }
}
