/*
 * Declares byte-backed parameter type codes, numbered from 0x01 for String through 0x06 for U8, so
 * every member fits in a single byte.
 */
using System;

using JALBERIO.Common.Items;
using JALBERIO.FX.Common.Database;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities;
using JALBERIO.Common.Macro;
using JALBERIO.Common;


namespace JALBERIO.FX.Compilers.Translators
{
    internal enum eParameterType : byte
    {
        String = 0x01,
        U16 = 0x02, 
        IP = 0x03, 
        A = 0x04, 
        B = 0x05, 
        U8 = 0x06
    }
    
}
