/*
 * A template for an IOM object that holds a numeric ID, a software key and an optional list of
 * replaceable object IDs. The list is kept as one upper-cased, comma-separated string and split
 * again each time ReplaceableObjects is read.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Devices.IOMs;

namespace JALBERIO.FX.Devices.IOMs
{
    [Serializable]
    internal class IOMObjcetTemplate : IIOMObjectTemplate
    {
        //comma separated of target generic ids
        private string m_ReplaceableObjects;
        private int    m_Id;
        private string m_SwId;

        public IOMObjcetTemplate(int id, string swId, string sReplaceableObjects)
        {
            m_Id = id;
            m_SwId = swId;
            // Upper-casing happens once here, so ReplaceableObjects and ToString always show the
            // upper-case form. Null stays null.
            m_ReplaceableObjects = sReplaceableObjects != null ? sReplaceableObjects.ToUpper() : null;
        }

        #region IIOMObjectTemplate Members

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<string> ReplaceableObjects
        {
            get 
            {
                JALBERIO.Utilities.Collections.Generics.ReadOnlyList<string> lstOutput;

                // Each read builds a new list. Pieces are not trimmed, so a stored "A, B" yields
                // "A" and " B". A null string yields an empty list.
                if (m_ReplaceableObjects != null)
                    lstOutput = new JALBERIO.Utilities.Collections.Generics.ReadOnlyList<string>(m_ReplaceableObjects.Split(','));
                else
                    lstOutput = new JALBERIO.Utilities.Collections.Generics.ReadOnlyList<string>(); 
                
                return lstOutput;
            }
        }

        public string SwId
        {
            get { return m_SwId; }
        }

        public int Id
        {
            get 
            {
                return m_Id;
            }
        }

        #endregion

        public override string ToString()
        {
            // SwId "K" with replaceable objects "A,B" gives "K (A,B)", and with none it gives "K
            // ()".
            return m_SwId + " (" + (m_ReplaceableObjects == null ? "" : m_ReplaceableObjects) + ")"; 
        }
    }
}
