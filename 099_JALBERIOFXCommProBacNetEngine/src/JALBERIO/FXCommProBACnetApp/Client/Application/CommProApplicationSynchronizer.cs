/*
 * Merges an uploaded byte stream into an APD application file and returns the merged file as a
 * stream. Synchronize first builds the original application, only to learn its CDB format, and
 * uses that format to turn the uploaded stream into an IFwDatabase. It then rewrites the APD's
 * export node from that database, builds a new application from the rewritten APD, copies the CP
 * values from the database tables onto its network and device profile items, and saves the result.
 * Every private step wraps its failures in ApplicationException, which Synchronize logs to the
 * console and throws again.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.CommPro.Device.Application;
using System.Collections;
using JALBERIO.Common.Application.CommPro;
using JALBERIO.FXCommProBacNet.Engine.Object;
using System.IO;

namespace JALBERIO.FXCommProBACnetApp.Client.Application
{
    public class CommProApplicationSynchronizer : Synchronizer
    {
        /// <summary>
        /// Raw uploaded stream. _loadByteStream turns it into the IFwDatabase. It is set once in
        /// the constructor.
        /// </summary>
        private byte[] _uploadedStream = null;
        /// <summary>
        /// APD bytes, used twice: first to read the CDB format, then as the base whose export node
        /// is rewritten.
        /// </summary>
        private byte[] _uploadedApdFile = null;

        /// <summary>
        /// Created once by _initialize. _synchronizePoints uses it to build applications and
        /// Synchronize uses it to save them.
        /// </summary>
        private JALBERIO.Common.Application.CommPro.ICommProApplicationManager _appManager;
        /// <summary>
        /// Used by _getCPValueFromTable to rebuild each CP type from its ID.
        /// </summary>
        private JALBERIO.Common.Types.TypeBuilder _typeBuilder;

        //-----------------------------------------------------
        internal CommProApplicationSynchronizer(byte[] uploadedApdFile, byte[] uploadedStream)
        //-----------------------------------------------------
        {
            // Runs before the byte arrays are stored. It throws System.Exception if a helper is
            // missing, so a failed construction never yields an instance.
            _initialize();
            this._uploadedApdFile = uploadedApdFile;
            this._uploadedStream = uploadedStream;
        }

        //-----------------------------------------------------
        public override System.IO.Stream Synchronize()
        //-----------------------------------------------------
        {
            System.IO.MemoryStream outStream = null;
            try
            {
                // This first build only supplies CDBFormat. That format decides how the uploaded
                // stream is read, and the application object itself is not used again.
                JALBERIO.Common.Application.CommPro.ICommProApplicationBACnet origCA = 
                    _appManager.BuildCommProApplicationBACnet(_uploadedApdFile);
                JALBERIO.Common.Types.eCDBApplicationFormat cpApFormat = origCA.CDBFormat;
                JALBERIO.Common.Application.Compiler.IFwDatabase fwDatabase =
                    _loadByteStream(_uploadedStream,  cpApFormat);
                // The export node is rewritten before the points are updated, because
                // _synchronizePoints builds its application from these updated bytes, not from the
                // original APD.
                byte[] updtApd = _synchronizeExport(_uploadedApdFile, fwDatabase);
                JALBERIO.Common.Application.CommPro.ICommProApplicationBACnet updCA = 
                    _synchronizePoints(updtApd, fwDatabase);
                // Saved with updtApd, the rewritten bytes, together with the application whose CPs
                // were just updated.
                byte[] updCaBytes = _appManager.SaveCommProApplicationBACnet(updCA, updtApd);
                outStream = new MemoryStream(updCaBytes);
            }
            catch (System.ApplicationException aex)
            {
                // Only ApplicationException is caught here, which is what the helpers turn every
                // failure into. A different exception type thrown by the two direct _appManager
                // calls passes through without this logging.
                if (DEBUG)
                    System.Console.WriteLine(aex.StackTrace);
                System.Console.WriteLine(aex.Message);
                if (null != outStream) outStream.Close();
                // Thrown again after logging, so the caller never receives a partial stream.
                throw aex;
            }
            // A MemoryStream built from a byte array starts at position 0, so the caller can read
            // it straight away.
            return outStream;
        }

        //-----------------------------------------------------
        private void _initialize()
        //-----------------------------------------------------
        {
            // The manager and the type builder are created together, and only when no manager
            // exists yet.
            if (null == _appManager)
            {
                _appManager = new JALBERIO.FX.Applications.Data.CommProApplicationManager();
                _typeBuilder = JALBERIO.Common.Types.TypeBuilder.GetInstance();
            }
            if (null == this._appManager)
            {
                throw new System.Exception("Synchronizer _initialize:: unable to build the CommProApplicationManager instance");
            }

            // These checks throw plain System.Exception, not ApplicationException, but they run
            // only during construction.
            if (null == this._typeBuilder)
            {
                throw new System.Exception("Synchronizer _initialize:: unable to get a valid instance of the TypeBuilder");
            }
        }

        //-----------------------------------------------------
        private JALBERIO.Common.Application.Compiler.IFwDatabase _loadByteStream(byte[] uploadedStream,
            JALBERIO.Common.Types.eCDBApplicationFormat cdbFormat)
        //-----------------------------------------------------
        {
            try
            {
                // A new instance is made for each call and is not kept between steps.
                JALBERIO.FX.Common.Database.ApplicationDecompiler appDecompiler = new JALBERIO.FX.Common.Database.ApplicationDecompiler();
                JALBERIO.Common.Application.Compiler.IFwDatabase fwDb = appDecompiler.Decompile(uploadedStream, cdbFormat);
                return fwDb;
            }
            catch (System.Exception tr1)
            {
                // Rewrapped as ApplicationException with the source and the method name as a
                // prefix, and the original kept as InnerException, so Synchronize's catch handles
                // it.
                throw new System.ApplicationException(  tr1.Source + " _loadByteStream:: " + tr1.Message, tr1);
            }
        }

        //-----------------------------------------------------
        private byte[] _synchronizeExport(byte[] origApd, JALBERIO.Common.Application.Compiler.IFwDatabase fwDb)
        //-----------------------------------------------------
        {
            try
            {
                JALBERIO.FX.Common.Database.ApplicationDecompiler appDecompiler = new JALBERIO.FX.Common.Database.ApplicationDecompiler();
                // UpdateExportNode combines the original APD with the database. The bytes it
                // returns are the APD used from this point on.
                byte[] endByte = appDecompiler.UpdateExportNode(origApd, fwDb);

                return endByte;
            }
            catch (System.Exception tr1)
            {
                // Same wrapping as in _loadByteStream, with this method's name in the message.
                throw new System.ApplicationException(tr1.Source + " _synchronizeExport:: " + tr1.Message, tr1);
            }
        }
        //-----------------------------------------------------
        private JALBERIO.Common.Application.CommPro.ICommProApplicationBACnet 
            _synchronizePoints(byte[] updApd, JALBERIO.Common.Application.Compiler.IFwDatabase fwDB)
        //-----------------------------------------------------
        {
            try
            {
                // A fresh application is built from the updated APD. Its items receive the CP
                // values, and it is the object Synchronize saves.
                JALBERIO.Common.Application.CommPro.ICommProApplicationBACnet updApp =
                      _appManager.BuildCommProApplicationBACnet(updApd);

                JALBERIO.Common.Application.Compiler.IDBTable cpsTable = null;
                // In non-BACnet formats one MainDB CPValues table feeds the network profile only.
                // Device profiles are left as they are in this branch.
                if (fwDB.DBFormat != JALBERIO.Common.Types.eCDBApplicationFormat.eCDBApplicationFormatBacnet)
                {
                    cpsTable = fwDB.GetArea(JALBERIO.Common.Application.Compiler.eDBArea.MainDB).
                                        GetTable(JALBERIO.Common.Application.Compiler.eDBTable.CPValues);

                    _updateNetworkProfileCPs(updApp.NetworkProfile, cpsTable);
                }
                else
                {
                    // updating cps value for distributed database (onsite/offsite).
                    // each part of the entire application will be updated singularly
                    // taking in account the item's key.
                    JALBERIO.FX.Common.Database.FwDistributedDatabase distribDB = fwDB as JALBERIO.FX.Common.Database.FwDistributedDatabase;

                    // The network profile takes its CPs from the control database of the first
                    // device application, so at least one must exist. A BACnet-format database
                    // that is not an FwDistributedDatabase gives null from the as-cast and fails
                    // here; the error reaches the caller as the wrapped ApplicationException.
                    JALBERIO.FX.Common.Database.FwDatabase fxDb = distribDB.GetControlDatabase
                                (updApp.DeviceApplications[0].Key);

                    cpsTable = fxDb.GetArea(JALBERIO.Common.Application.Compiler.eDBArea.MainDB).
                                GetTable(JALBERIO.Common.Application.Compiler.eDBTable.CPValues);
                    _updateNetworkProfileCPs(updApp.NetworkProfile, cpsTable);

                    // Each device application, the first one included, gets its profile CPs from
                    // the control database that matches its Key.
                    for (int i = 0; i < updApp.DeviceApplications.Count; i++)
                    {
                        JALBERIO.Common.Application.IDeviceApplication devApplication = updApp.DeviceApplications[i];
                        fxDb = distribDB.GetControlDatabase(devApplication.Key);

                        cpsTable = fxDb.GetArea(JALBERIO.Common.Application.Compiler.eDBArea.MainDB).
                        GetTable(JALBERIO.Common.Application.Compiler.eDBTable.CPValues);

                        _updateDeviceProfileCPs(devApplication.Profile, cpsTable);
                    }
                }
                return updApp;
            }

            catch (System.Exception tr1)
            {
                throw new System.ApplicationException(tr1.Source + " _synchronizePoints:: " + tr1.Message, tr1);
            }
        }

        //-----------------------------------------------------
        private JALBERIO.Common.Types.IValue _getCPValueFromTable(int startIndex, JALBERIO.Common.Types.IType cpType, byte[] cpsvalues)
        //-----------------------------------------------------
        {
            try
            {
                // Copies cpType.Length bytes from startIndex. For example, length 2 and start 4
                // copy table bytes 4 and 5. A table too short for that range makes Array.Copy
                // throw, and the catch below handles it.
                byte[] valueBytes = new byte[cpType.Length];
                System.Array.Copy(cpsvalues, startIndex, valueBytes, 0, cpType.Length);

                // The type is rebuilt from its ID by the TypeBuilder before the raw bytes are
                // converted.
                JALBERIO.Common.Types.IType itemType = this._typeBuilder.Build(cpType.ID);
                JALBERIO.Common.Types.IValue value = JALBERIO.Common.Items.Converter.RawToValue(itemType, valueBytes,true);
                return value;
            }
            catch (System.Exception exc)
            {
                // Any failure returns null. The callers then keep the item's current value but
                // still move their offset forward.
                System.Console.WriteLine(exc.StackTrace);
                return null;
            }
        }

        //-----------------------------------------------------
        private void _updateDeviceProfileCPs(JALBERIO.Common.Application.IProfile<JALBERIO.Common.Items.IDeviceItem> devProfile,
                                             JALBERIO.Common.Application.Compiler.IDBTable cpsTable)
        //-----------------------------------------------------
        {
            if (DEBUG)
                printDevCPs(devProfile);

            // Sorts a copy of the list, so the profile's own list keeps its order. The CP table is
            // read in ascending PositionIndex order.
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.IDeviceItem> permItems = devProfile.PermanentItems;
            List<JALBERIO.Common.Items.IDeviceItem> lstPerm = new List<JALBERIO.Common.Items.IDeviceItem>(permItems);
            lstPerm.Sort(new DeviceItemPositionComparer());

            // With no permanent items, the table bytes are never read.
            if (lstPerm.Count > 0)
            {
                byte[] cpsvalues = cpsTable.GetBytes();
                int cpstart = 0;
                for (short i = 0; i < lstPerm.Count; i++)
                {
                    JALBERIO.Common.Items.IDeviceItem cp = lstPerm[i];
                    JALBERIO.Common.Types.IValue newValue = this._getCPValueFromTable(cpstart, cp.Type, cpsvalues);
                    if (null != newValue)
                    {
                        cp.Value = newValue;
                    }
                    // The offset moves forward even when decoding failed, so later items stay
                    // aligned. For example, type lengths 2, 4 and 1 read from offsets 0, 2 and 6.
                    cpstart += cp.Type.Length;

                    // Only for device closest to me no Variables
                    if (cp.ItemCategory != JALBERIO.Common.Items.eItemCategory.eVar)
                    {
                        // Each non-eVar permanent item is cast to ITarget and its source to
                        // INetworkItem, so such an item must be an ITarget with a non-null source.
                        // Otherwise the exception reaches _synchronizePoints and is wrapped there.
                        JALBERIO.Common.Items.ITarget target = (JALBERIO.Common.Items.ITarget)cp;
                        JALBERIO.Common.Items.ISource source = target.Source;
                        if (((JALBERIO.Common.Items.INetworkItem)source).ItemCategory == JALBERIO.Common.Items.eItemCategory.eOport)
                        {
                            JALBERIO.Common.Items.INetworkItem nitem = source as JALBERIO.Common.Items.INetworkItem;
                            // The linked output port receives the same value, and keeps its own
                            // value if decoding failed.
                            if (null != newValue)
                                nitem.Value = newValue;
                        }
                    }
                }
            }
            if (DEBUG)
                printDevCPs(devProfile);
        }
		
        //-----------------------------------------------------
		private void _updateNetworkProfileCPs(JALBERIO.Common.Network.INetworkProfile netProfile,
                                              JALBERIO.Common.Application.Compiler.IDBTable cpsTable)
        //-----------------------------------------------------
        {
            if (DEBUG)
                printNetItems(netProfile);
            
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.INetworkItem> netitems = netProfile.NetworkItems;
            // Keyed by ExportIndex. A second permanent item with the same ExportIndex makes Add
            // throw, and the error is wrapped as ApplicationException upstream.
            SortedList netItemsList = new SortedList();
            foreach (JALBERIO.Common.Items.INetworkItem item in netitems)
            {
                if (item.IsPermanent)
                {
                    netItemsList.Add(item.ExportIndex, item);
                }
            }
            {
                // Read even when there are no permanent items, unlike the device-profile version.
                byte[] cpsvalues = cpsTable.GetBytes();
                {
                    int cpstart = 0;
                    {
                        {
                            {
                                {
                                    // Expects export indexes 0 to Count-1 with no gaps. For a
                                    // missing key IndexOfKey returns -1 and GetByIndex(-1) throws;
                                    // for example, keys 0, 1, 3 fail at i = 2.
                                    for (short i = 0; i < netItemsList.Count; i++)    
                                    {
                                        int index = netItemsList.IndexOfKey(i);
                                        JALBERIO.Common.Items.INetworkItem cp = (JALBERIO.Common.Items.INetworkItem)netItemsList.GetByIndex(index);
                                        JALBERIO.Common.Types.IValue newValue = _getCPValueFromTable(cpstart, cp.Type, cpsvalues);
                                        if (null != newValue)
                                        {
                                            cp.Value = newValue;
                                        }
                                        // Same running offset as the device version: bytes are
                                        // consumed in export-index order, by each item's type
                                        // length.
                                        cpstart += cp.Type.Length;
                                    }
                                    if (DEBUG)
                                        printNetItems(netProfile);
                                }
                            }
                        }
                    }
                }
            }
        }
	
        //----------------------------------------------------
        private void printNetItems(JALBERIO.Common.Network.INetworkProfile _netProfile)
        //----------------------------------------------------
        {
            // Debug dump of the permanent network items. It runs before and after the update, and
            // only when DEBUG is set.
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.INetworkItem> netitems = _netProfile.NetworkItems;
            System.Console.WriteLine("***************  NETWORK PROFILE CPs  ***************");
            foreach (JALBERIO.Common.Items.INetworkItem item in netitems)
            {
                if (item.IsPermanent)
                {
                    System.Console.WriteLine(item.Key + " = " + item.Value);
                }
            }
        }

        //----------------------------------------------------
        private void printDevCPs(JALBERIO.Common.Application.IProfile<JALBERIO.Common.Items.IDeviceItem> devProfile)
        //----------------------------------------------------
        {
            // Debug dump of the device profile's permanent items in the profile's own order, not
            // the sorted one.
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<JALBERIO.Common.Items.IDeviceItem> permItems = devProfile.PermanentItems;
            System.Console.WriteLine("**************  DEVICE PROFILE CPs  ****************");
            foreach (JALBERIO.Common.Items.IDeviceItem item in permItems)
            {
                System.Console.WriteLine(item.Key + " = " + item.Value);
            }
        }

        private class DeviceItemPositionComparer : System.Collections.Generic.IComparer<JALBERIO.Common.Items.IDeviceItem>
        {
            public int Compare(JALBERIO.Common.Items.IDeviceItem x, JALBERIO.Common.Items.IDeviceItem y)
            {
                JALBERIO.Common.Items.IDeviceItem xt = (JALBERIO.Common.Items.IDeviceItem)x;
                JALBERIO.Common.Items.IDeviceItem yt = (JALBERIO.Common.Items.IDeviceItem)y;

                // Sorts by ascending PositionIndex. Equal positions compare as 0, and List.Sort
                // does not keep their input order.
                return xt.PositionIndex - yt.PositionIndex;
            }
        }
        //----------------------------------------------------
        private static bool DEBUG = false;
        //----------------------------------------------------
    }
}
