using JALBERIO.Utilities.Generics;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Base type contract: identity, storage size and the invalid/default values.
    /// </summary>
    public interface IType
    {

        /// <summary>
        /// Display name of the type
        /// </summary>
        string Name { get; }
        /// <summary>
        /// Several identifiers exist side by side: display, field, ID, and numeric.
        /// </summary>
        string FieldName { get; }
        string ID { get; }

        /// <summary>
        /// Internal storage length in bytes. For custom types (e.g. enum) native size is returned.
        /// </summary>
        int Length { get; }

 
        /// <summary>
        /// Numeric ID that contains a numeric coding of the type
        /// (I.e. can contain N2, LON, EXPESS, numeric, etc. type coding) 
        /// </summary>
        int NumericID { get; }

        /// <summary>
        /// Pairs with Invalid; when it is false, Invalid is null.
        /// </summary>
        bool HasInvalid { get; }
        /// <summary>
        /// The INVALID value or Null if not supported
        /// </summary>
        IValue Invalid { get; }

        /// <summary>
        /// True if default value exists
        /// </summary>
        bool HasDefault { get; }

        /// <summary>
        /// The default value or Null if not supported
        /// </summary>
        IValue Default { get; }

        /// <summary>
        /// Parses the specified parms.
        /// </summary>
        /// <param name="parms">The parms.</param>
        /// <returns></returns>
        IValue CreateValue(object parms);

        /// <summary>
        /// Creates the initial value.
        /// </summary>
        /// <returns></returns>
        IValue GetDefault();

        /// <summary>
        /// Extra metadata describing the type.
        /// </summary>
        ITypeInfo TypeInfo { get; }
    }
}
