#region USING DIRECTIVES

using System;
using System.IO;
using System.Text;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.FXCommProN2.Server;
using JALBERIO.FXCommProN2.Server.Interfaces;

using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Application;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.CommPro.Device.Application;
using JALBERIO.FX.Common.Database;
using JALBERIO.Common.Application.CommPro;

using JALBERIO.CommPro;
using JALBERIO.Common.Network;

#endregion

namespace JALBERIO.FXCommProN2.Client.Application
{
    public class CommProN2Synchronizer : Synchronizer
    {
        private byte[] byteStream;
        private byte[] apd;
        private ICommProApplicationManager _appManager;
        private ITypeBuilder typeBuilder;

        /// <summary>
        /// When true, the profiles are printed before and after each update and stack traces are
        /// written on failure.
        /// </summary>
        private static bool DEBUG = false;

        //  must be called by the CommProN2SynchronizerFactory
        internal CommProN2Synchronizer(byte[] oldApd, byte[] updByteStream, String snvtP)
        {
            // Runs first so the manager and type builder exist before any stream is stored.
            // Construction throws if either cannot be obtained.
            _initialize();
            this.apd = oldApd;
            this.byteStream = updByteStream;
        }

        /// <summary>
        /// This function parses the input Byte Stream and searches for Configuration points.<br />
        /// The values of these Configuration points are then updated into the already existing Apd stream.<br /><br />
        /// <b>The function first loads the new APD Stream into the Client DLL.</b><br />
        /// <b>And then, the Export Node is fully updated on the existing Apd stream in the Client DLL.</b><br />
        /// <b>Finally, the updated Network and Device Profiles are used to build and return the updated Apd stream.</b>
        /// </summary>
        /// <returns>Merged stream containing the latest Configuration point values.</returns>
        public override Stream Synchronize()
        {
            MemoryStream output = null;
            ICommProApplicationN2 cpN2Tmp = null;
            ICommProApplicationN2 cpN2 = null;

            try
            {
                cpN2Tmp = _appManager.BuildCommProApplicationN2(apd);

                IFwDatabase upd_fwDb = _loadByteStream(byteStream, cpN2Tmp.CDBFormat);

                // The export node is updated before the points. The points are then applied to an
                // application rebuilt from this updated package, not from the original one.
                byte[] exportUpdApd = _synchronizeExport(apd, upd_fwDb);

                cpN2 = _synchronizePoints(exportUpdApd, upd_fwDb);

                // Saves against the export-updated bytes, so the changes from both steps end up in
                // the returned stream.
                byte[] updApd = _appManager.SaveCommProApplicationN2(cpN2, exportUpdApd);

                output = new MemoryStream(updApd);
            }
            catch (ApplicationException ex)
            {
                if (DEBUG)
                {
                    Console.WriteLine(ex.StackTrace);
                }
                Console.WriteLine(ex.Message);

                // At this point output is always null, because it is assigned only by the last
                // statement of the try block.
                if (output != null)
                    output.Close();
                // Only ApplicationException is caught here, which covers the wrappers from the
                // private steps. Any other exception passes through without being logged.
                throw ex;
            }

            return output;
        }

        /// <summary>
        /// Decompile the input Apd Byte Stream
        /// </summary>
        /// <param name="byteStr">Apd input Byte Stream</param>
        /// <param name="cdbFormat">Database file format (CDB by default)</param>
        /// <returns>
        /// <b>IFwDatabase:</b> Database tables from the input Apd stream
        /// </returns>
        private IFwDatabase _loadByteStream(byte[] byteStr, eCDBApplicationFormat cdbFormat)
        {
            try
            {
                JALBERIO.FX.Common.Database.ApplicationDecompiler dbInfo = new JALBERIO.FX.Common.Database.ApplicationDecompiler();

                IFwDatabase upd_fwDb = dbInfo.Decompile(byteStr, cdbFormat);

                return upd_fwDb;
            }
            catch (Exception ex)
            {
                // Wraps the failure with the step name and keeps the original as the inner
                // exception, so Synchronize can catch it as an ApplicationException.
                throw new ApplicationException(ex.Source + " _loadByteStream:: " + ex.Message, ex);
            }
        }

        /// <summary>
        /// Updates the <b>Export node</b> of an Apd input Byte Stream with the <b>"Export" table</b> of a <i>Fw Database</i><br />
        /// <b>(used in the CommPro-N2 Syncronization process)</b>
        /// </summary>
        /// <param name="origApd">Input Byte Stream of an complete Apd</param>
        /// <param name="fwDb">Decompiled database from another Apd</param>
        /// <returns>A byte array corresponding to the modified updApd</returns>
        private byte[] _synchronizeExport(byte[] origApd, IFwDatabase fwDb)
        {
            try
            {
                JALBERIO.FX.Common.Database.ApplicationDecompiler dbInfo = new JALBERIO.FX.Common.Database.ApplicationDecompiler();

                byte[] exportUpdApd = dbInfo.UpdateExportNode(origApd, fwDb);

                return exportUpdApd;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(ex.Source + " _synchronizeExport:: " + ex.Message, ex);
            }
        }

        /// <summary>
        /// This function is the <b>core</b> to the Synchronizaton process. It is where all the points of an application<br />
        /// are gathered and then updated by the values that are present in another given application.<br /><br />
        /// <b>It searches for any point contained in both applications; only points whose context relate to the<br />
        /// "Network" and "Device" may be updated. It includes the following categories:</b><br />
        /// <i>
        /// <b>XNC Network Profile</b> {NV, NVI, NVO, RR_Input, RR_Output, Alarm, Event, Schedule, Misc, Internal}<br />
        /// <b>Control Profile</b> {NV, NVI, NVO, RR_Input, RR_Output, Alarm, Event, Schedule}<br />
        /// <b>Internal Profile</b> {NV, NVI, NVO, RR_Input, RR_Output, Alarm, Event}<br />
        /// </i>
        /// </summary>
        /// <param name="updApd">Input Byte Stream of an already updated Apd</param>
        /// <param name="fwDb">Decompiled database from another Apd</param>
        /// <returns>The CommPro Application updated with values of points in the Control Database</returns>
        private ICommProApplicationN2 _synchronizePoints(byte[] updApd, IFwDatabase fwDb)
        {
            try
            {
                ICommProApplicationN2 updApp = _appManager.BuildCommProApplicationN2(updApd);

                IDBTable tbCPs;

                // A non-distributed database holds a single configuration table, and that table is
                // applied only to the network profile. Device profiles are left untouched in this
                // case.
                if (fwDb.DBFormat != eCDBApplicationFormat.Distributed)
                {
                    tbCPs = fwDb.GetArea(eDBArea.MainDB).GetTable(eDBTable.CPValues);

                    _updateNetworkProfileCPs(updApp.NetworkProfile, tbCPs);
                }
                else
                {
                    // A distributed database holds one control database per device application,
                    // looked up by the device application's key.
                    FwDistributedDatabase extDistDb = fwDb as FwDistributedDatabase;

                    // The network profile takes its values from the first device application's
                    // control database. With no device applications this throws, and the error
                    // comes back wrapped as an ApplicationException.
                    FwDatabase ctrlDb = extDistDb.GetControlDatabase(updApp.DeviceApplications[0].Key);
                    tbCPs = ctrlDb.GetArea(eDBArea.MainDB).GetTable(eDBTable.CPValues);

                    _updateNetworkProfileCPs(updApp.NetworkProfile, tbCPs);

                    for (int i = 0; i < updApp.DeviceApplications.Count; i++)
                    {
                        IDeviceApplication devApp = updApp.DeviceApplications[i];
                        ctrlDb = extDistDb.GetControlDatabase(devApp.Key);
                        tbCPs = ctrlDb.GetArea(eDBArea.MainDB).GetTable(eDBTable.CPValues);

                        _updateDeviceProfileCPs(devApp.Profile, tbCPs);
                    }
                }

                return updApp;
            }
            catch (Exception ex)
            {
                throw new ApplicationException(ex.Source + " _synchronizePoints:: " + ex.Message, ex);
            }
        }

        /// <summary>
        /// Returns a value corresponding to an IType in the Current "CommPro-N2 - CPs" Table
        /// </summary>
        /// <param name="startIndex">Position in the table where the value starts</param>
        /// <param name="cpType">IType of the configuration point</param>
        /// <param name="cpsvalues">Byte array of the whole "CPs" table</param>
        /// <returns>The value of the configuration point</returns>
        private IValue _getCPValueFromTable(int startIndex, IType cpType, byte[] cpsvalues)
        {
            try
            {
                // Reads exactly Type.Length bytes starting at startIndex. If the table is too
                // short, Array.Copy throws, and that throw is turned into a null return.
                byte[] cpRawValue = new byte[cpType.Length];
                Array.Copy(cpsvalues, startIndex, cpRawValue, 0, cpType.Length);

                // The value is converted using a type rebuilt from the item's type ID, not the
                // item's own type instance. Only Length is taken from the item's type.
                IType realType = typeBuilder.Build(cpType.ID);
                IValue cpValue = JALBERIO.Common.Items.Converter.RawToValue(realType, cpRawValue, true);

                return cpValue;
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.StackTrace);
                // A null result tells the callers to keep the item's current value. They still
                // advance the offset by the item's length.
                return null;
            }
        }

        /// <summary>
        /// Based of the Position Index (the order in which a configuration point was added to the Application)
        /// , subclass that implements the <i>Comparer</i> interface by <b>implementing the Compare method with our own implementation</b>.
        /// </summary>
        private class DeviceItemPositionComparer : IComparer<IDeviceItem>
        {
            public int Compare(IDeviceItem x, IDeviceItem y)
            {
                IDeviceItem item1 = (IDeviceItem)x;
                IDeviceItem item2 = (IDeviceItem)y;

                // Plain subtraction of the two indexes gives ascending order by PositionIndex. For
                // example, 3 and 7 compare as -4, so the item at 3 comes first.
                return item1.PositionIndex - item2.PositionIndex;
            }
        }

        /// <summary>
        /// Updates the configuration points of a Device Profile<br />
        /// <b>(used in the CommPro-N2 Syncronization process)</b>
        /// </summary>
        /// <param name="devProfile">Device Profile of a Device Application</param>
        /// <param name="cpsTable">"CommPro-N2 - CPs" Table present in a Fw Database</param>
        private void _updateDeviceProfileCPs(IProfile<IDeviceItem> devProfile, IDBTable cpsTable)
        {
            #region DEBUG -> PRINT DEVICE PROFILE CPs

            if (DEBUG)
                printDevCPs(devProfile);

            #endregion
            

            // this list is already sorted by its ItemDescriptorTable order
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IDeviceItem> devCPs = devProfile.PermanentItems;

            #region Update the Device Profile with the new values

            /**********************************/
            /* GET DEVICE PERMANENT CPs VALUES */
            /**********************************/
            // We reorder them inside a new list
            List<IDeviceItem> innerDevCPs = new List<IDeviceItem>(devCPs);
            // The table stores the values one after another in the order the points were added.
            // Reading in the list's own order would misalign the offsets.
            innerDevCPs.Sort(new DeviceItemPositionComparer());


            /**********************************/
            /* COPY DEVICE CPs VALUES FROM TABLE */
            /**********************************/
            byte[] cpsvalues = cpsTable.GetBytes();
            int startIndex = 0;

            for (short i = 0; i < innerDevCPs.Count; i++)
            {
                IDeviceItem cpItem = innerDevCPs[i];

                IValue cpValue = _getCPValueFromTable(startIndex, cpItem.Type, cpsvalues);
                if (cpValue != null)
                    cpItem.Value = cpValue;

                // The offset advances even when conversion fails, so one bad value does not shift
                // the values after it. For example, lengths 2, 4 and 1 give starts at 0, 2 and 6.
                startIndex += cpItem.Type.Length;


                // now, check if it is an export point connected to a network CP
                if (cpItem.ItemCategory != eItemCategory.PropertyItem)
                {
                    // Every permanent item that is not a PropertyItem is assumed to be an ITarget
                    // whose source is an INetworkItem. If that does not hold, the cast throws.
                    ITarget exportCp = (ITarget)cpItem;
                    ISource networkCp = exportCp.Source;

                    if (((INetworkItem)networkCp).ItemCategory == eItemCategory.NetworkItem)
                    {
                        INetworkItem netCP = (INetworkItem)networkCp;
                        // The linked network point gets the same value as the export point, even
                        // when that value is null.
                        netCP.Value = cpValue;     // save in the new value the network config. point
                    }
                }
            }

            #endregion

            #region DEBUG -> PRINT DEVICE PROFILE CPs

            if (DEBUG)
                printDevCPs(devProfile);

            #endregion
        }

        /// <summary>
        /// This function updates the IValue of every CP of the CommPro Network Profile that is present in the given
        /// Database and has a mathching Item key.
        /// </summary>
        /// <param name="netProfile">CommPro Network Profile</param>
        /// <param name="cpsTable">Table containing the CPs of a Database</param>
        private void _updateNetworkProfileCPs(INetworkProfile netProfile, IDBTable cpsTable)
        {
            #region DEBUG -> PRINT NETWORK PROFILE CPs

            if (DEBUG)
                printNetItems(netProfile);

            #endregion

            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INetworkItem> netItms = netProfile.NetworkItems;
            


            #region Update the Network Profile with the new values

            /**********************************/
            /* GET NETWORK PROFILE CPs AND ORDER THEM BY EXPORT INDEX */
            /**********************************/
            // The PermanentItems order is based on the XIF file's ordering propertie
            // However, the values of the CPs that Ref allows us to manipulate must be ordered according to their Export Index!
            SortedList orderedNetItms = new SortedList();   // Sorted by Export Index

            foreach (INetworkItem item in netItms)
            {
                if (item.IsPermanent)
                    orderedNetItms.Add(item.ExportIndex, item);
            }


            /**********************************/
            /* COPY NETWORK CPs VALUES FROM TABLE */
            /**********************************/
            byte[] cpsvalues = cpsTable.GetBytes();
            int startIndex = 0;
            
            // The loop looks up keys 0 to Count-1. This assumes the export indexes are contiguous
            // from 0 and typed as a short key. If a key is missing, IndexOfKey returns -1 and
            // GetByIndex throws.
            for (short i = 0; i < orderedNetItms.Count; i++)
            {
                int index = orderedNetItms.IndexOfKey(i);                   // get the index of the "i" key in the SortedList
                INetworkItem netItm = (INetworkItem)orderedNetItms.GetByIndex(index);   // save the Net Item that has the next "lower" export index
                IValue cpValue = _getCPValueFromTable(startIndex, netItm.Type, cpsvalues);

                if (cpValue != null)
                    netItm.Value = cpValue;

                // Values are packed in export-index order, so each value starts where the previous
                // one ended.
                startIndex += netItm.Type.Length;
            }
            
            #endregion

            #region DEBUG -> PRINT NETWORK PROFILE CPs

            if (DEBUG)
                printNetItems(netProfile);

            #endregion
        }


        /// <summary>
        /// Auxiliary function that initializes the Synchronizer.
        /// </summary>
        private void _initialize()
        {
            // Both fields are set together. The null checks below cover a failed construction or a
            // null singleton.
            if (_appManager == null)
            {
                _appManager = new JALBERIO.FX.Applications.Data.CommProApplicationManager();
                typeBuilder = TypeBuilder.GetInstance();
            }

            if (_appManager == null)
            {
                throw new Exception("Synchronizer _initialize: unable to build the CommProApplicationManager instance");
            }
            if (typeBuilder == null)
            {
                throw new Exception("Synchronizer _initialize: unable to get a valid instance of the TypeBuilder");
            }
        }

        /// <summary>
        /// Print the configuration points in a Network Profile.
        /// </summary>
        /// <param name="_netProfile">Network Profile of a generated Apd stream</param>
        private void printNetItems(INetworkProfile _netProfile)
        {
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INetworkItem> netItms = _netProfile.NetworkItems;

            Console.WriteLine("***************  NETWORK PROFILE CPs  ***************");
            foreach (INetworkItem item in netItms)
            {
                if (item.IsPermanent)
                    Console.WriteLine(item.Key + " = " + item.Value);
            }
        }

        /// <summary>
        /// Print the configuration points in a Device Profile.
        /// </summary>
        /// <param name="devProfile">Device Profile of a generated Apd stream</param>
        private void printDevCPs(IProfile<IDeviceItem> devProfile)
        {
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IDeviceItem> devCPs = devProfile.PermanentItems;

            Console.WriteLine("**************  DEVICE PROFILE CPs  ****************");
            foreach (IDeviceItem cpItem in devCPs)
            {
                Console.WriteLine(cpItem.Key + " = " + cpItem.Value);
            }
        }
    }

}
