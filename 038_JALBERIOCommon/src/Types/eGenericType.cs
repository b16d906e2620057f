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
      Unknown,

      // Members the callers use under these names.
      TEXT = 6,
      ENUM = 7,
      BITFIELD = 8,
      USER = 9,
    }
}
