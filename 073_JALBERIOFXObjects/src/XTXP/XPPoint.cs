/*
 * Describes one input or output point of an XP module: its name, direction, analog or digital
 * kind, owning module name and attribute list, plus application and object indexes assigned after
 * construction. Attribute lookup goes by name through the list given to the constructor.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Items;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.FX.Common;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Objects.XTXP
{
    /// <summary>
    /// Represents an individual Input or Output point in the XP10x module.
    /// Contains a collection of points attributs associated to specified points
    /// </summary>
    [Serializable]
    public class XPPoint : IXPPoint
    {
        #region Constants
        protected const short XTXP_CDB_FIXED_DIM = 25;  //dimensions of CDB user space (bytes)
        protected const short XTXP_CDB_FIXED_NUM_FIELDS = 18; //POINTS_NUM defined in 2.x
        #endregion

        #region Fields
		string msName;							//name of point	
		protected JALBERIO.Common.Items.eDirection msDirection;				//point direction
		protected eChannelType mePointType;						//analog or digital
        ObjectItemList<IStandardAttribute> moAttributes;	//list of point attribs (changed from foundation)
        int moAppIndex;                     // app index
        int moObjIndex;                     // obj index
		#endregion

		#region Constructors
        /// <summary>
        /// This constructor leaves the name null; it can be set later through SetName.
        /// </summary>
        public XPPoint(ObjectItemList<IStandardAttribute> atts, JALBERIO.Common.Items.eDirection direction, eChannelType pType, string modname)
        {
            // The list is stored by reference, so later changes made through the caller's list
            // show through PointAttributes.
            moAttributes = atts;
            msDirection = direction;
            mePointType = pType;
            moModuleName = modname;
        }

        public XPPoint(string Name, string modname, ObjectItemList<IStandardAttribute> atts, JALBERIO.Common.Items.eDirection direction, eChannelType pType)
        {
            msName = Name;
            moAttributes = atts;
            msDirection = direction;
            mePointType = pType;
            moModuleName = modname;
        }

		#endregion

        #region Methods
        public IStandardAttribute GetPointAttribute(eXPPointAttribute attType)
		{
			IStandardAttribute att = null;

            // The enum member's name is the lookup key, so attribute names in the list must match
            // eXPPointAttribute member names exactly.
            att = moAttributes.GetItemByName(attType.ToString());

			return att;
		}
        #endregion

        #region IXPPoint Members

        public string Name
        {
            get { return msName; }
        }

        public JALBERIO.Common.Items.eDirection Direction
        {
            get { return msDirection; }
        }

        public eChannelType PointType
        {
            get { return mePointType; }
        }

        /// <summary>
        /// Returns the stored list itself through a read-only interface rather than a copy.
        /// </summary>
        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IStandardAttribute> PointAttributes
        {
            get { return moAttributes; }
        }

        string moModuleName;
        public string ModuleName
        {
            get { return moModuleName; }
        }

		/// <summary>
		/// Internal, so only this assembly can rename a point after construction.
		/// </summary>
		internal void SetName(string name)
		{
			msName = name;
		}

        private string sSwPortName;

        public string SwPortName
        {
            get { return sSwPortName; }
            set { sSwPortName = value; }
        }

        public int AppIndex
        {
            get
            {
                return moAppIndex;
            }
            set
            {
                moAppIndex = value;
            }
        }

        /// <summary>
        /// XPModule sets this to a one-based position among points of the same kind, e.g. the
        /// second analog input gets 2.
        /// </summary>
        public int ObjIndex
        {
            get
            {
                return moObjIndex;
            }
            set
            {
                moObjIndex = value;
            }
        }
        #endregion
    }
}
