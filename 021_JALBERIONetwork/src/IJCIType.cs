using System;

namespace JALBERIO.Network
{
    /// <summary>
    /// This enumeration represents the category of the IJCIType
    /// </summary>
    public enum TypeCategory
    {
        /// <summary>
        /// Tells which members of IJCIType apply, for example EnumsStates for ENUM, or getField and
        /// fieldsCount for STRUCT.
        /// </summary>
        NUMERIC,
        ENUM,
        TEXTUAL,
        STRUCT,
        BITFIELD,
        UNKNOWN,
        UNSUPPORTED,
        Array,
    }

    /// <summary>
    /// This interface represents a Type.
    /// </summary>
    public interface IJCIType
    {
        // CONSTRUCTION
        IJCIValue createInstance(byte[] rawData);
        IJCIValue createInstance(string valueAsString);

        // ATTRIBUTES
        string Name
        {
            get;
        }

        IEnumStateCollection EnumsStates
        {
            get;
        }

        /// <summary>
        /// Max and Min are themselves values of this type, so comparing them takes the value
        /// interface.
        /// </summary>
        IJCIValue Max
        {
            get;
        }

        IJCIValue Min
        {
            get;
        }
        // METHODS

        /// <summary>
        /// Returns TRUE if the type can be casted implicitly to the target type
        /// </summary>
        /// <param name="targetType">the destination type</param>
        /// <returns>TRUE if the type can be casted implicitly to the target type</returns>
        bool CanCastTo(IJCIType targetType);

        TypeCategory category
        {
            get;
        }

        /// <summary>
        /// This method is used to get the subType given its index in the set of the structure's subTypes
        /// </summary>
        /// <param name="index">the index of the subtype</param>
        /// <returns>the subType</returns>
        IJCIType getField(int index);

        /// <summary>
        /// This property returns the number of the fields included in the structure
        /// </summary>
        int fieldsCount
        {
            get;
        }

        /// <summary>
        /// Differs from Name as the numeric identifier of the type.
        /// </summary>
        int typeIndex
        {
            get;
        }
   
    }
}
