/*
 * Turns SNVT type ids into items by building an IType through the shared TypeBuilder and wrapping
 * it with ItemBuilder under a given name. A single instance is kept in a static field.
 * Instance(path) must run first to create it; after that the parameterless Instance() returns it,
 * and before that it throws. Callers can ask by SNVT id string, by numeric factor mapped to a
 * scheduler id, or by FxScheduleType. Every path ends in MakeItem(string, string), which returns
 * null on failure rather than throwing.
 */
using System;
using System.IO;
using System.Collections.Generic;

using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Utilities.Tracer;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.FxCommProBACnet.Driver;


namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Maker
{
    internal class FxItemMaker
    {
        /// <summary>
        /// Ci sono dei data type personalizzati per FX. occorre legge un ulteriore file di snvt data type.
        /// </summary>
        public const string snvtfileName = @"Types\SNVTs.xml";

        /// <summary>
        /// SNVT id strings for the FX calendar and scheduler items; the factor map and
        /// MakeScheduleItem choose among them.
        /// </summary>
        public const string Calendar_ExceptionEvent = "40070";
        public const string OnOff_Scheduler = "40060";
        public const string OnOff_Alternate_Scheduler = "40061";
        public const string Weekly_Scheduler = "40050";
        public const string Weekly_Alternate_Scheduler = "40051";

        /// <summary>
        /// Maps a numeric factor to a SNVT id string; only 192, 193 and 194 are entries, so the
        /// alternate scheduler ids can never be reached through a factor.
        /// </summary>
        private Dictionary<int, string> _factorSNVTtypeMap = new Dictionary<int, string>();

        private TypeBuilder _snvttypeBuilder;
        private static FxItemMaker _instance;

        protected FxItemMaker(string fileName)
        {
            _snvttypeBuilder = TypeBuilder.GetInstance();

            // crea la mappa dei factor alle stringhe di scheduler
            _factorSNVTtypeMap.Add(194, Calendar_ExceptionEvent);
            _factorSNVTtypeMap.Add(193, OnOff_Scheduler);
            _factorSNVTtypeMap.Add(192, Weekly_Scheduler);

        }

        public static FxItemMaker Instance()
        {
            if (FxItemMaker._instance == null)
                throw new InvalidEngineInizializationException("FxItemMaker was not inizialized with snvt.xml");

            return FxItemMaker._instance;
        }

        /// <summary>
        /// Only the first call looks at snvtsPath; later calls ignore the argument and return the
        /// instance already made, even when a different path is passed.
        /// </summary>
        public static FxItemMaker Instance(string snvtsPath)
        {
            if (FxItemMaker._instance == null)
            {
                string[] lSNVTfile = Directory.GetFiles(snvtsPath, FxItemMaker.snvtfileName);

                // The search result is reduced to found or not found and handed to Check.Ensure as
                // the contract that the SNVT file exists.
                bool lbres = lSNVTfile.Length > 0;
                Check.Ensure(lbres);

                FxItemMaker._instance = new FxItemMaker(Path.Combine(snvtsPath,FxItemMaker.snvtfileName));
            }

            return FxItemMaker._instance;
        }

        /// <summary>
        /// Any exception from building the type or the item is logged with the offending snvtId and
        /// turned into a null result, so callers must test for null.
        /// </summary>
        public IItem MakeItem(string snvtId, string ItemName)
        {
            IItem lItem;
            try
            {
                IType lType = this._snvttypeBuilder.Build(snvtId);
                lItem = ItemBuilder.Build(ItemName, lType);
            }
            catch (Exception lEx)
            {
                lItem = null;
                string lerr = "Unable to create FxItem with svntId " + snvtId;
                LogTracer.WriteException(lerr, lEx);
            }

            return lItem;

        }

        /// <summary>
        /// For example, factor 192 maps to "40050" and yields a weekly scheduler item; an unmapped
        /// factor returns null without building anything.
        /// </summary>
        public IItem MakeItem(int factor,string ItemName)
        {
            IItem lItem = null;
            string lstrId = null;

            // cava il dataType associato al factor
            bool lbfound = this._factorSNVTtypeMap.TryGetValue(factor, out lstrId);
            if ( lbfound )
            {
                lItem = this.MakeItem(lstrId, ItemName);
            }

            return lItem;

        }

        /// <summary>
        /// Each case picks one of the four scheduler ids; any other FxScheduleType value leaves the
        /// item null.
        /// </summary>
        public IItem MakeScheduleItem(FxScheduleType type, string ItemName)
        {
            IItem lItem = null;
            switch (type)
            {
                case FxScheduleType.eOnOff_Scheduler:
                    lItem = this.MakeItem(FxItemMaker.OnOff_Scheduler, ItemName);
                    break;
                case FxScheduleType.eOnOff_Alternate_Scheduler:
                    lItem = this.MakeItem(FxItemMaker.OnOff_Alternate_Scheduler, ItemName);
                    break;
                case FxScheduleType.eWeekly_Scheduler:
                    lItem = this.MakeItem(FxItemMaker.Weekly_Scheduler, ItemName);
                    break;
                case FxScheduleType.eWeekly_Alternate_Scheduler:
                    lItem = this.MakeItem(FxItemMaker.Weekly_Alternate_Scheduler, ItemName);
                    break;
            }

            return lItem;
        }


    }
}
