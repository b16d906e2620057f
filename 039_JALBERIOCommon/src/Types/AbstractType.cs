/*
 * Holds what every type shares and fills it in once, at construction: the identity strings, the
 * invalid and default values with their presence flags, and a TypeInfo built from the number
 * parsed out of the ID. The abstract create, DoCreateDefaultValue and stream Serialize/Deserialize
 * overloads are left to the concrete types. CreateValue and GetDefault route to those overloads.
 */
using System;
using System.IO;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Base of every type: identity, invalid and default values, the type info read from the
    /// type defaults, and the value factory the concrete types fill in.
    /// </summary>
    [Serializable]
    public abstract class AbstractType : ITypeEx
    {
        string _id;
        string _name;
        /// <summary>
        /// Not set here; a derived type assigns it, otherwise FieldName stays empty.
        /// </summary>
        protected string _fieldName = "";

        protected IValue _invalidValue;
        protected IValue _defaultValue;
        protected bool _hasInvalid;
        protected bool _hasDefault;

        protected TypeInfo m_typeInfo;

        protected AbstractType(string id, string name, IValue invalidValue, IValue defaultValue)
        {
            _id = id;
            _name = name;
            _invalidValue = invalidValue;
            _hasInvalid = (invalidValue != null);
            // The invalid value object itself is flagged, so anything holding this same object
            // sees IsInvalid as true.
            if (_hasInvalid)
                invalidValue.IsInvalid = true;
            _defaultValue = defaultValue;
            _hasDefault = (defaultValue != null);

            // Type info starts from fixed fallbacks. The defaults manager is consulted only when
            // something has already instantiated it, so building a type never creates the manager.
            int numericID = pGetNumericID(id);
            int priority = 9000000;
            string states = "";
            if (TypeDefaultManager.IsInstantiated)
            {
                ITypeInfo defaults = TypeDefaultManager.CreateInstance().GetTypeInfo(numericID.ToString());
                priority = defaults.Priority;
                states = defaults.DefaultStates;
            }
            // The editing type is left Unknown here and filled in on each read of TypeInfo.
            m_typeInfo = new TypeInfo(numericID, priority, states, TypesUtility.GetSchedulerType(numericID), eEditingType.Unknown);
        }

        protected AbstractType(string id, string name)
            : this(id, name, null, null)
        {
        }

        #region IType Members

        public string Name
        {
            get { return _name; }
        }

        /// <summary>
        /// The type's name ("SNVT_temp_p"), as the grids and documentation show a type.
        /// </summary>
        public override string ToString()
        {
            return _name;
        }

        public string FieldName
        {
            get { return _fieldName; }
        }

        public string ID
        {
            get { return _id; }
        }

        public abstract int Length { get; }

        /// <summary>
        /// The number after the ID's prefix: "SNVT_105" and "SNVT_105&amp;value" give 105,
        /// "N2_80001" gives 80001; an ID without that number gives 0.
        /// </summary>
        public virtual int NumericID
        {
            get { return m_typeInfo.Id; }
        }

        public bool HasInvalid
        {
            get { return _hasInvalid; }
        }

        public IValue Invalid
        {
            get { return _invalidValue; }
        }

        public bool HasDefault
        {
            get { return _hasDefault; }
        }

        public IValue Default
        {
            get { return _defaultValue; }
        }

        public IValue CreateValue(object parms)
        {
            return create(parms);
        }

        /// <summary>
        /// The type's default value, or a new initial value when the type has none.
        /// </summary>
        public IValue GetDefault()
        {
            // Without a stored default, every call builds a fresh value through the concrete type.
            if (_hasDefault)
                return _defaultValue;
            return DoCreateDefaultValue();
        }

        public ITypeInfo TypeInfo
        {
            get
            {
                // Overwrites the Unknown set in the constructor on every read, so the editing type
                // is TypesUtility's current answer for this type.
                m_typeInfo.EditingType = TypesUtility.GetEditingType(this);
                return m_typeInfo;
            }
        }

        #endregion

        public IValue GetInvalid()
        {
            return _invalidValue;
        }

        public void SetDefault(IValue value)
        {
            // Passing null removes the default, so GetDefault falls back to creating one.
            _defaultValue = value;
            _hasDefault = (value != null);
        }

        #region ITypeEx Members

        public abstract void Serialize(Stream outputStream, IValue val, eSerializedFormat mode);
        public abstract void Serialize(Stream outputStream, IValue val, eSerializedFormat mode, bool reverse);
        public abstract IValue Deserialize(Stream inputStream, eSerializedFormat mode);
        public abstract IValue Deserialize(Stream inputStream, eSerializedFormat mode, bool reverse);

        #endregion

        protected internal abstract IValue create(object parms);
        protected internal abstract IValue DoCreateDefaultValue();

        private static int pGetNumericID(string id)
        {
            int numericID = 0;
            if (id != null)
            {
                // Without '_', IndexOf gives -1, so parsing starts at 0 and "42" gives 42. With
                // "SNVT_105&value", start is 5 and end is 8, so "105" is parsed. When end is not
                // past start, as in "SNVT_&x", nothing is parsed and 0 stays.
                int start = id.IndexOf('_') + 1;
                int end = id.IndexOf('&');
                if (end < 0)
                    end = id.Length;
                if (end > start && !int.TryParse(id.Substring(start, end - start), out numericID))
                    numericID = 0;
            }
            return numericID;
        }
    }
}
