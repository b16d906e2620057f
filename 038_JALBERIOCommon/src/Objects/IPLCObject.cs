/*
 * Describes a native object that holds a PLC program: its type, internal variables and editable
 * source code. Its methods return the source and variable files as strings, with or without a
 * path.
 */
using System;
using System.Collections.Generic;


using JALBERIO.Common.Devices;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects.Items;

namespace JALBERIO.Common.Objects
{
    public interface IPLCObject : INativeObject
    {
        #region Data

        #region Properties

        // Object PLC Type: NONE, Ladder, I List, FSM
        ePLCType PLCType { get; }

        /// <summary>
        /// Typed as a mutable List rather than a read-only list, so callers can add or remove
        /// entries through it.
        /// </summary>
        List<IPLCInternalVariable> PLCIntVars { get; }
        //Action
        string SourceCode { get; set; }

        #endregion

        #endregion

        #region Methods
        //Action
        string CreateSourceFile();

        string CreateSourceFile(string path);

        string CreateVarFile();

        string CreateVarFile(string path);

        #endregion

    }
}
