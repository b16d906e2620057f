/*
 * Writes the current values of connected CP items into the CPValues table, in ExportIndex order.
 * This keeps the values aligned with the descriptor records that CPTranslator writes.
 * CPTranslator.Translate must therefore run first, since it assigns the indexes and marks
 * unconnected items with -1.
 */
using System.Collections.Generic;

using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.FX.Common.Database;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Compilers.Translators
{
	public class CPValuesTranslator : TableTranslator
	{
        public CPValuesTranslator(FwDatabase db) : base(db)
		{
		}

        /// <summary>
        /// Sorts ascending by ExportIndex, the same order in which CPTranslator numbered the
        /// connected items.
        /// </summary>
        private class CPComparer : IComparer<IDeviceItem>
        {
            public int Compare(IDeviceItem x, IDeviceItem y)
            {
                return (x.ExportIndex.CompareTo(y.ExportIndex));
            }
        }
              
        public override DBTable Translate(object source)
        {
            // The source must be an IDeviceApplication with a non-null profile, otherwise a
            // NullReferenceException is thrown.
            IProfile<IDeviceItem> profile = (source as IDeviceApplication).Profile;
            DBTable oCPValuesTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.CPValues);
            // A null or empty permanent item list produces an empty CPValues table.
            if (profile.PermanentItems != null && profile.PermanentItems.Count > 0)
            {
                ///sort the list in order to write value of CP in the Database in the same order than CP descriptors
                List<IDeviceItem> cpList = new List<IDeviceItem>(profile.PermanentItems.FindAll(item => item.ExportIndex > -1));
                cpList.Sort(new CPComparer());

                foreach (IDeviceItem cp in cpList)
                {
                    oCPValuesTable.AddBytes(cp.Name, Converter.ValueToRaw(cp, true));
                }
            }
            return oCPValuesTable;
        }  
	}
}
