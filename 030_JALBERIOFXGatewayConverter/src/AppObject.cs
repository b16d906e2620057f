/*
 * Represents one application object that is either read from a project XML node or created from
 * given values. Each object has a user name, made unique within an AppObjects collection, and a
 * positional key derived from its index. The index is taken as the collection's count at
 * construction, so it equals the object's position only if the caller appends the object right
 * after creating it. After objects are removed from the collection, RemapKey recomputes the index
 * from the current position and keeps the previous key in OldGlobalKey, so references written with
 * the old key can be matched to the new one.
 */
namespace JALBERIO.FX.GatewayConverter
{
    using System;
    using System.Diagnostics;
    using System.Xml;

    internal class AppObject
    {
        # region Data members
        protected string m_strUserName;
        protected string m_strXpos;
        protected string m_strYpos;		
        /// <summary>
        /// Set to true only by the gateway subclass constructors, and ToBeRemoved may be set only
        /// on such objects.
        /// </summary>
        protected bool m_bIsGwObject = false;
        protected int m_nObjectIndex = 0;
        protected AppObjectProfile m_oAppObjectProfile = null;
        protected bool m_bToBeRemoved = false;
        protected XmlNode m_oXmlNode = null;
        /// <summary>
        /// Null until RemapKey runs. After that it holds the key the object had just before the
        /// call.
        /// </summary>
        private string m_strOldGlobalKey = null;

        // Constructor:
        // ===========
        internal AppObject(AppObjects oAppObjects, XmlNode oXmlNode)
        {
            // The index equals the current count, so with 3 objects already present the index is 3
            // and the key is O4, which matches the object's position once it is appended.
            m_nObjectIndex = oAppObjects.Count;
            m_oXmlNode = oXmlNode;
            string strUserName = oXmlNode.SelectSingleNode("UserName").InnerText;

            m_strXpos = oXmlNode.SelectSingleNode("X_Position").InnerText;
            m_strYpos = oXmlNode.SelectSingleNode("Y_Position").InnerText;

            // The name is made unique before the object joins the collection, so its own name is
            // never compared against itself.
            m_strUserName = pCalculateAppObjectUniqueName(strUserName, oAppObjects);
        }

        /// <summary>
        /// Leaves the XML node null, so RemoveXmlNode must not be called on objects built this way.
        /// </summary>
        internal AppObject(AppObjects oAppObjects, string strUserName, string strXpos, string strYpos)
        {
            m_nObjectIndex = oAppObjects.Count;
            m_strXpos = strXpos;
            m_strYpos = strYpos;
            m_strUserName = pCalculateAppObjectUniqueName(strUserName, oAppObjects);
        }

        # endregion
        
        # region Properties

        // Index:
        // =====
        internal int Index
        {
            get
            {
                return m_nObjectIndex;
            }
        }

        internal string GlobalKey
        {
            get
            {
                // Keys are one-based, so index 0 yields O1.
                int nGlobalKeyInVisiWin = m_nObjectIndex+1;
                return string.Format("O" + nGlobalKeyInVisiWin);
            }
        }

        internal string UserName
        {
            get
            {
                return m_strUserName;
            }
        }

        internal string Xpos
        {
            get
            {
                return m_strXpos;
            }
        }

        internal string Ypos
        {
            get
            {
                return m_strYpos;
            }
        }

        internal AppObjectProfile Profile
        {
            get
            {
                return m_oAppObjectProfile;
            }
        }

        internal bool IsGateway
        {
            get
            {
                return m_bIsGwObject;
            }
        }

        // ToBeRemoved:
        // ===========
        internal bool ToBeRemoved
        {
            get
            {
                return m_bToBeRemoved;
            }
            set
            {
                // The assert is checked only in debug builds, so in release any object can be
                // flagged.
                Debug.Assert(IsGateway, "Only Gateway Objects must be removed");
                m_bToBeRemoved = value;
            }
        }

        internal string OldGlobalKey
        {
            get
            {
                return m_strOldGlobalKey;
            }
        }

        # endregion
        
        # region Methods

        // Methods:
        // =======
        internal void AttachProfile(AppObjectProfile oAppObjectProfile)
        {
            m_oAppObjectProfile = oAppObjectProfile;
        }

        /// <summary>
        /// Example: with objects O1, O2 and O3 and the second one removed, the third moves to index
        /// 1, its key becomes O2, and OldGlobalKey holds O3. If this object is not in the
        /// collection, the index stays the same but OldGlobalKey is still overwritten.
        /// </summary>
        internal void RemapKey(AppObjects oAppObjects)
        {
            m_strOldGlobalKey = GlobalKey;

            int i = 0;
            foreach (AppObject oAppObj in oAppObjects)
            {
                if(oAppObj == this)
                {
                    m_nObjectIndex = i;
                    break;
                }
                i++;
            }
        }

		internal void RemoveXmlNode()
		{
			m_oXmlNode.ParentNode.RemoveChild(m_oXmlNode);
		}

        // pCalculateAppObjectUniqueName:
        // ============================
        private string pCalculateAppObjectUniqueName(string strName, AppObjects oAppObjects)
        {
            string strUserName = strName;
            int i = 0;
            // Consider Device user name case insensitive...
            while (oAppObjects.NameExists(strUserName)) 
            {
                // Appends 1, 2 and so on until no name matches. For example, Pump with Pump and
                // PUMP1 already present yields Pump2.
                i++;
                strUserName = strName + i.ToString();
            }
            return strUserName;
        }

        # endregion
        
        # region Overriden methods

        // ToString:
        // ========
        public override string ToString()
        {
            // Example output: Pump {O2}.
            return UserName + " {" + GlobalKey + "}";
        }

        # endregion
    }
}
