/*
 * Maps each measurement system to at most one system-specific unit entry and resolves missing
 * systems by falling back from US to UK to SI, so callers get SI when nothing more specific was
 * stored.
 */
using System;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.Common.Exceptions;

namespace JALBERIO.Common.UoM
{
    [Serializable]
    internal class Units : IUnits
    {
        private Hashtable InternalMap = new Hashtable();
        /// <summary>
        /// Hashtable.Add throws ArgumentException when the system already has an entry.
        /// </summary>
        public void Add(eMeasureSystem key, ISystemUoM unit)
        {
            InternalMap.Add(key, unit);
        }

        public ISystemUoM this[eMeasureSystem key]
        {
            get
            {
                ISystemUoM oReturn;
                oReturn = (ISystemUoM)InternalMap[key];
                // Hashtable returns null for a missing key, which starts the fallback; a system
                // other than SI, UK or US keeps null.
                if (oReturn == null)
                {
                    switch (key)
                    {
                        // A missing SI entry ends every fallback chain with UoMException.
                        case eMeasureSystem.SI:     // Busquem SI
                            if (oReturn == null)
                                throw new UoMException("The UoM for SI in undefined");
                            break;

                        case eMeasureSystem.UK:     // Busquem UK

                            // Si no hi ha haura d'estar definida la de SI.
                            oReturn = this[eMeasureSystem.SI];
                            break;

                        case eMeasureSystem.US:     // Busquem US

                            // Si no hi ha la cercarem en el UK
                            oReturn = this[eMeasureSystem.UK];
                            break;
                    }
                }
                return oReturn;
            }
        }

        #region IEnumerable Members

        public System.Collections.IEnumerator GetEnumerator()
        {
            return InternalMap.Values.GetEnumerator();
        }

        #endregion

        #region ICounteable Members

        /// <summary>
        /// Counts stored entries only; systems reached by fallback are not counted.
        /// </summary>
        public int Count
        {
            get
            {
                return InternalMap.Count;
            }
        }

        #endregion
    }
}
