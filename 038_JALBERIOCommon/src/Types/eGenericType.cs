using System;

namespace JALBERIO.Common.Types
{
    /// <summary>
    /// Unknown is last, with value 5.
    /// </summary>
    public enum eGenericType
    {
      Numeric,
      Enumeration,
      Struct,
      Textual,
        Array,
      Unknown   
    }
}
