/*
 * Read-only list of parameters with lookup by key.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Services;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Common
{
    [Serializable]
    public class Parameters : ReadOnlyList<IParameter>, IParameters
    {
        public Parameters(IEnumerable<IParameter> parameters):base(parameters)
        {
        }
        /// <summary>
        /// Scans in order and returns the first parameter whose key equals key, or whose last
        /// backslash segment does; for the stored key Device\3, both Device\3 and 3 match. Returns
        /// null when nothing matches.
        /// </summary>
        public IParameter GetItemByKey(string key)
        {
            IParameter temp;
            for (int i = 0; i <= base.Count - 1; i++)
            {
                temp = base[i];
                string globalKey = temp.Key;
                int iInd = globalKey.LastIndexOf("\\");
                string sKey = "";
                if (iInd >= 0)
                {
                    sKey = globalKey.Substring(iInd+1);
                }

                if (globalKey == key || sKey == key)
                {
                    return temp;
                }
            }
            return null;
        }
    }
}
