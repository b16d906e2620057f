/*
 * Keeps a label/value table describing one LON device and fills it from the network engine in one
 * of two ways. UpdateFromNetwork refreshes every row in a single pass through the synchronous
 * interface. AsynchUpdateDeviceInfo issues one asynchronous read per call, cycling through node
 * info, node status, application name and logical address. Each reply's callback writes its rows,
 * advances the cycle on success and clears the pending-request ID. A freshness flag is set when
 * device info is written and cleared when a caller takes the table.
 */
using System;
using System.Diagnostics;

using JALBERIO.Network;
using JALBERIO.Network.LON;
using JALBERIO.Common;
using JALBERIO.Common.AsynchEngine;



namespace JALBERIO.PlugIns.LON.Common
{
    public class NetworkDeviceInfoRetriever
    {
        private ILonNetworkDeviceEngine dev;

        /// <summary>
        /// Rows are indexed by NodeInfoID. Column 0 holds the display label and column 1 holds the
        /// current value.
        /// </summary>
        private string[,]               details;

        /// <summary>
        /// Chooses the next asynchronous read: 0 node info, 1 node status, 2 application name, 3
        /// logical address.
        /// </summary>
        private int                     asynchGetRoundRobinIndex   = 0;
        /// <summary>
        /// -1 means no asynchronous request is outstanding. Otherwise it holds the ID the engine
        /// returned, which the callback resets to -1.
        /// </summary>
        private long                    nodeInfoAsynchPendingRequestID = -1;
        private bool                    bUpdatedInfoAvailable      = false;

        /// <summary>
        /// Row indexes into details. ID_TAIL_IDENTIFIER equals the row count (13) and has no row of
        /// its own.
        /// </summary>
        private enum NodeInfoID: int
        {
                    ID_NAME          = 0,
                    ID_MANUFACTURER  = 1,
                    ID_CATEGORY      = 2,
                    ID_SUBNET_ID     = 3,
                    ID_NODE_ID       = 4,
                    ID_NEURON_ID     = 5,
                    ID_PROGRAM_ID    = 6,
                    ID_DEVICE_CLASS  = 7,
                    ID_DEVICE_SUBCLASS=8,
                    ID_DESCRIPTION   = 9,
                    ID_MODEL_TYPE    = 10,
                    ID_DEVICE_MODEL  = 11,
                    ID_NODE_STATUS   = 12,
                    ID_TAIL_IDENTIFIER=13
        };


        private const string STR_NAME                 = "Name";
        private const string STR_MANUFACTURER         = "Manufacturer";
        private const string STR_CATEGORY             = "Category";
        private const string STR_SUBNETID             = "Subnet ID";
        private const string STR_NODE_ID              = "Node ID";
        private const string STR_NEURON_ID            = "Neuron ID";
        private const string STR_PROGRAM_ID           = "Program ID";
        private const string STR_DEVICE_CLASS         = "Device Class";
        private const string STR_DEVICE_SUBCLASS      = "Device Subclass";
        private const string STR_DESCRIPTION          = "Description";
        private const string STR_MODELTYPE            = "Model Type";
        private const string STR_MODE                 = "Model";
        private const string STR_STATUS               = "State";
        private const string STR_NOT_AVAILABLE        = "Not available";
        private const string STR_EXCEPTION_ON_READ    = "read error";


        public NetworkDeviceInfoRetriever(ILonNetworkDeviceEngine dev)
        {
            this.dev   = dev;

            // One row per NodeInfoID below ID_TAIL_IDENTIFIER. Labels are assigned in enum order
            // so that each label sits in the row its value is written to.
            details    = new string[13, 2];

            details[0,0] = STR_NAME;
            details[1,0] = STR_MANUFACTURER;
            details[2,0] = STR_CATEGORY;
            details[3,0] = STR_SUBNETID;
            details[4,0] = STR_NODE_ID;
            details[5,0] = STR_NEURON_ID;
            details[6,0] = STR_PROGRAM_ID;
            details[7,0] = STR_DEVICE_CLASS;
            details[8,0] = STR_DEVICE_SUBCLASS;
            details[9,0] = STR_DESCRIPTION;
            details[10,0]= STR_MODELTYPE;
            details[11,0]= STR_MODE;
            details[12,0]= STR_STATUS;

            for (int i = 0; i < details.GetLength(0); i++)
                details[i,1] = STR_NOT_AVAILABLE;
        }

        public void UpdateFromNetwork()
        {
            // The engine must also implement ISynchLonNetworkDeviceEngine, or this cast throws
            // InvalidCastException.
            LonDeviceInfo nodeInfo = ((ISynchLonNetworkDeviceEngine)dev).GetNodeInfo();
            updateDeviceInfo(nodeInfo);

            updateLogicalAddress(dev.LogicalAddress);

            LonNodeStatus nodeStatus = ((ISynchLonNetworkDeviceEngine)dev).getNodeStatus();
            updateNodeStatus(nodeStatus);

            updatePhysicalAndApplication(dev.PhysicalAddress, dev.ApplicationName);

            bUpdatedInfoAvailable = true;
        }

        public bool AsynchUpdateDeviceInfo()
        {
            // Only one request is in flight at a time. The caller gets false and can try again on
            // a later poll.
            if (nodeInfoAsynchPendingRequestID != -1)
                return false;

            // The callbacks advance the index only on success, so a failed step is repeated on the
            // next call rather than skipped.
            switch (asynchGetRoundRobinIndex)
            {
                case 0:
                    {
                        nodeInfoAsynchPendingRequestID = ((IAsynchLonNetworkDeviceEngine)dev).asynchGetNodeInfo(new AsynchRequestEvent(_asynchGetDeviceInfo));
                        break;
                    }

                case 1:
                    {
                        nodeInfoAsynchPendingRequestID = ((IAsynchLonNetworkDeviceEngine)dev).asynchGetNodeStatus(new AsynchRequestEvent(_asynchGetNodeStatus));
                        break;
                    }

                case 2:
                    {
                        nodeInfoAsynchPendingRequestID = ((IAsynchLonNetworkDeviceEngine)dev).asynchGetApplicationName(new AsynchRequestEvent(_asynchGetApplicationName));
                        break;
                    }

                case 3:
                    {
                        nodeInfoAsynchPendingRequestID = ((IAsynchLonNetworkDeviceEngine)dev).asynchGetLogicalAddress(new AsynchRequestEvent(_asynchGetLogicalAddress));
                        // The reset happens when the request is issued, so the cycle restarts at
                        // node info even if this logical-address read fails.
                        asynchGetRoundRobinIndex = 0;
                        break;
                    }
            }

            return true;
        }

        public string[,] GetPrintableDeviceInfoDetails()
        {
            // Taking the table consumes the freshness flag. The returned array is the live field,
            // so later callbacks change its contents in place.
            bUpdatedInfoAvailable = false;
            return details;
        }

        public bool FreshInfoAvailable
        {
            get { return bUpdatedInfoAvailable; }
        }
        

        private void _asynchGetDeviceInfo(object sender, long requestID, LongOperationResult opResult, object eventParameters)
        {
            // The ID check runs only in debug builds.
            Debug.Assert(requestID == nodeInfoAsynchPendingRequestID, "_asynchGetDeviceInfo wrong requestID");

            if (opResult == LongOperationResult.SUCCESS && eventParameters != null)
            {
                LonDeviceInfo nodeInfo = (LonDeviceInfo)eventParameters;

                updateDeviceInfo(nodeInfo);
                asynchGetRoundRobinIndex++;
            }
            else
            {
                // On failure the eight descriptive rows show the read-error text. The index stays
                // at 0, so node info is requested again.
                updateDeviceInfo(null);
            }

            // Clearing the pending ID is the last step, which lets AsynchUpdateDeviceInfo issue
            // the next read.
            lock (this)
            {
                nodeInfoAsynchPendingRequestID = -1;
            }
        }

        private void _asynchGetNodeStatus(object sender, long requestID, LongOperationResult opResult, object eventParameters)
        {
            Debug.Assert(requestID == nodeInfoAsynchPendingRequestID);

            if (opResult == LongOperationResult.SUCCESS && eventParameters != null)
            {
                LonNodeStatus nodeStatus = (LonNodeStatus)eventParameters;

                updateNodeStatus(nodeStatus);
                asynchGetRoundRobinIndex++;
            }
            else
            {
                // On failure the status row keeps its previous text. The index stays at 1, so the
                // status is read again on the next call.
                Debug.Assert(false, "_asynchGetNodeStatus due to an exception");
            }

            lock (this)
            {
                nodeInfoAsynchPendingRequestID = -1;
            }
        }

        private void _asynchGetLogicalAddress(object sender, long requestID, LongOperationResult opResult, object eventParameters)
        {
            Debug.Assert(requestID == nodeInfoAsynchPendingRequestID);

            if (opResult == LongOperationResult.SUCCESS && eventParameters != null)
            {
                string logicalAddress = (string)eventParameters;

                updateLogicalAddress(logicalAddress);
                asynchGetRoundRobinIndex = 0;
            }
            else
            {
                // On failure the subnet and node rows keep their previous values.
                Debug.Assert(false, "_asynchGetLogicalAddress due to an exception");
            }

            lock (this)
            {
                nodeInfoAsynchPendingRequestID = -1;
            }
        }

        private void _asynchGetApplicationName(object sender, long requestID, LongOperationResult opResult, object eventParameters)
        {
            Debug.Assert(requestID == nodeInfoAsynchPendingRequestID);

            if (opResult == LongOperationResult.SUCCESS && eventParameters != null)
            {
                string applicationName = (string)eventParameters;
                
                // The Neuron ID row takes the engine's PhysicalAddress property as read at
                // callback time. Only the program name comes from the reply.
                updatePhysicalAndApplication(dev.PhysicalAddress, applicationName);
                asynchGetRoundRobinIndex++;
            }
            else
            {
                // Both rows show the read-error text, and the index stays at 2 so the name is
                // requested again.
                updatePhysicalAndApplication(STR_EXCEPTION_ON_READ, STR_EXCEPTION_ON_READ);
            }

            lock (this)
            {
                nodeInfoAsynchPendingRequestID = -1;
            }
        }

        /// <summary>
        /// Writes only the eight descriptive rows; the address and status rows are left unchanged.
        /// This is the only helper that sets the freshness flag, so in the asynchronous cycle
        /// FreshInfoAvailable becomes true only after a node-info reply, whether it succeeded or
        /// failed.
        /// </summary>
        private void updateDeviceInfo(LonDeviceInfo nodeInfo) 
        {
            if (nodeInfo == null)
            {
                details[(int)NodeInfoID.ID_NAME,          1] = STR_EXCEPTION_ON_READ;
                details[(int)NodeInfoID.ID_MANUFACTURER,  1] = STR_EXCEPTION_ON_READ;
                details[(int)NodeInfoID.ID_CATEGORY,      1] = STR_EXCEPTION_ON_READ;
                details[(int)NodeInfoID.ID_DEVICE_CLASS,  1] = STR_EXCEPTION_ON_READ;
                details[(int)NodeInfoID.ID_DEVICE_SUBCLASS, 1] = STR_EXCEPTION_ON_READ;
                details[(int)NodeInfoID.ID_DESCRIPTION,   1] = STR_EXCEPTION_ON_READ;
                details[(int)NodeInfoID.ID_MODEL_TYPE,    1] = STR_EXCEPTION_ON_READ;
                details[(int)NodeInfoID.ID_DEVICE_MODEL,  1] = STR_EXCEPTION_ON_READ;
            }
            else
            {
                details[(int)NodeInfoID.ID_NAME,        1] = nodeInfo.Name;
                details[(int)NodeInfoID.ID_MANUFACTURER,1] = nodeInfo.Manufacturer;
                details[(int)NodeInfoID.ID_CATEGORY,    1] = nodeInfo.Category;
                details[(int)NodeInfoID.ID_DEVICE_CLASS,1] = nodeInfo.DeviceClass;
                details[(int)NodeInfoID.ID_DEVICE_SUBCLASS, 1] = nodeInfo.DeviceSubClass;
                details[(int)NodeInfoID.ID_DESCRIPTION, 1] = nodeInfo.Description;
                details[(int)NodeInfoID.ID_MODEL_TYPE,  1] = nodeInfo.ModelType;
                details[(int)NodeInfoID.ID_DEVICE_MODEL,1] = nodeInfo.DeviceModel;
            }
            bUpdatedInfoAvailable = true;
        }

        /// <summary>
        /// Fills the Neuron ID and Program ID rows, from a successful read or with the error text.
        /// </summary>
        private void updatePhysicalAndApplication(string physicalAddress, string applicationName)
        {
            details[(int)NodeInfoID.ID_NEURON_ID,     1] = physicalAddress;
            details[(int)NodeInfoID.ID_PROGRAM_ID,    1] = applicationName;
        }

        private void updateNodeStatus(LonNodeStatus nodeStatus)
        {
            details[(int)NodeInfoID.ID_NODE_STATUS,    1] = nodeStatus.ToString();
        }
    
        /// <summary>
        /// Splits on '.'. Two parts are read as subnet.node. With three parts the first is dropped,
        /// so "1.5.12" gives subnet 5 and node 12. Any other count shows the not-available text in
        /// both rows.
        /// </summary>
        private void updateLogicalAddress(string logicalAddress)
        {
            string[] logicalAddressParsed = logicalAddress.Split(".".ToCharArray());

            switch (logicalAddressParsed.Length)
            {
                case 2: 
                        details[(int)NodeInfoID.ID_SUBNET_ID, 1] = logicalAddressParsed[0];
                        details[(int)NodeInfoID.ID_NODE_ID,   1] = logicalAddressParsed[1];         
                        break;

                case 3:
                        details[(int)NodeInfoID.ID_SUBNET_ID, 1] = logicalAddressParsed[1];
                        details[(int)NodeInfoID.ID_NODE_ID,   1] = logicalAddressParsed[2];
                        break;

                default: 
                        details[(int)NodeInfoID.ID_SUBNET_ID, 1] = STR_NOT_AVAILABLE;
                        details[(int)NodeInfoID.ID_NODE_ID,   1] = STR_NOT_AVAILABLE;
                        break;
            }
        }
    }
}
