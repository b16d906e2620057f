using System;
using JALBERIO.Common;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Represents a value.
    /// The internal type of object can be modified after creating it
    /// Use as example the change of value from normal to invalid.
    /// As part of this types has reverse reference. They could not
    /// assign the type on first use. Types acomulate a list of
    /// objects those are types of. By this way the reverse reference
    /// can be rewrited.
    /// </summary>
    [Serializable ()]
	public abstract class Value : IValue, IStringConvertable
	{
		IType   _type;
        bool    _invalid;
        bool    _default;

        /// <summary>
        /// Converts the value to a string.
        /// </summary>
        /// <returns>String.</returns>
        public abstract string Serialize();

        /// <summary>
        /// Constructor. Internal use. The external objects should use
        /// the repository of types.
        /// </summary>
        /// <param name="type">Value type.</param>
        internal Value(IType type, bool invalid, bool def)
		{
            _type = type;
            _invalid = invalid;
            _default = def;
		}

        internal Value(IType type)
            :this(type, false, false)
        {
        }

        /// <summary>
        /// Computes the ToSingle() method. This method must be implemented by
        /// the subclasses that are suppossed to respond to this method (enums and
        /// extended).
        /// </summary>
        /// <returns></returns>
        virtual public float ToSingle()
        {
            // NaN means this subclass has no numeric form.
            return Single.NaN;
        }

        /// <summary>
        /// Type descriptor of the object.
        /// </summary>
		public IType Type
		{
			get{ return _type; }
		}

        /// <summary>
        /// Return if the value is an invalid value.
        /// </summary>
        public bool IsInvalid
        {
            get { return _invalid; }
            // Settable so that an existing value can be turned invalid after creation.
            set { _invalid = value; }
        }

        public bool IsDefault
        {
            get {
                if (this.Type.HasDefault)
                {
                    // This compares identity, not equality, so only the type's own Default
                    // instance counts. The result overwrites the constructor flag, which is used
                    // only when the type has no default.
                    _default = ((object)this == (object)this.Type.Default);
                }

                return _default;}
        }

        /// <summary>
        /// Type.fixTypes calls this to set the reverse reference once the owning type exists.
        /// </summary>
        virtual internal void setType(IType type)
        {
            _type = type;
        }

        public override string ToString()
        {
            // Throws on purpose, so every concrete subclass must override this.
            throw new NotImplementedException("Value.ToString() - This method must be overridden in concrete subclasses");
        }

	}
}
