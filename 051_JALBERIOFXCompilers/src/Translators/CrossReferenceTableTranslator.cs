/*
 * Builds the cross-reference table for an application. Translate first calls Initialize, which
 * resets the instance lists and counters and sorts connections into kinds: internally connected
 * network items, device outputs wired to a local device item, and explicit permanent items.
 * Translate then writes three counts and one row per connection in a fixed order. Each row comes
 * from CreateRow, which takes its values from a Connection. Each Connection resolves its
 * addresses, factor and references once, when it is built.
 */
using System;
using System.Collections.Generic;

using JALBERIO.FX.Common.Database;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.Common.Application;
using JALBERIO.FX.Common;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Utilities.Converters;

namespace JALBERIO.FX.Compilers.Translators
{
    public class CrossReferenceTableTranslator : TableTranslator
    {
        /// <summary>
        /// Holds non-permanent network sources, each paired with its first target, and every
        /// network item that is not an output, paired with its source.
        /// </summary>
        private List<Connection> m_NVConnections;
        private List<Connection> m_CPConnections;
        /// <summary>
        /// Receives every target after the first, both from network sources and from local device
        /// outputs.
        /// </summary>
        private List<Connection> m_SecondaryConnections;
        private List<Connection> m_LocalConnections;
        private List<Connection> m_ExplicitCPs;

        /// <summary>
        /// Counts one per main connection: network, local or explicit CP. Secondary targets are not
        /// counted, so this can be lower than the number of rows written.
        /// </summary>
        private short m_CountConnections;
        /// <summary>
        /// These two counts cover only rows built from network items, so NVs plus CPs equals the
        /// network part of m_CountConnections.
        /// </summary>
        private short m_NumNVs;
        private short m_NumCPs;
        private ICompilingDictionary m_Reference;

        

        public CrossReferenceTableTranslator(JALBERIO.FX.Common.Database.FwDatabase db, ICompilingDictionary references) : base(db)
        {
            m_Reference = references;
        }

        public override DBTable Translate(object source)
        {
            DBTable table = (DBTable)DatabaseFactory.CreateTable(eDBTable.TABLE_CROSSREFERENCE);
            IApplication app = source as IApplication;
            Check.Assert(app != null, "Source must be an IApplication");
            Initialize(app);
            // Each short count is turned into host-order bytes by BitConverter and then passed
            // through BaseConverter.SwapBytes before it is stored.
            table.AddBytes("Num Connections", BaseConverter.SwapBytes(BitConverter.GetBytes(m_CountConnections)));
            table.AddBytes("Num NVs", BaseConverter.SwapBytes(BitConverter.GetBytes(m_NumNVs)));
            table.AddBytes("Num CPs", BaseConverter.SwapBytes(BitConverter.GetBytes(m_NumCPs)));
            // The index runs on across all five lists. Row labels stay unique and follow the write
            // order: NV, CP, secondary, local, explicit CP.
            int index = 1;
            DBTable.ByteArray row;

            foreach (Connection c in m_NVConnections)
            {
                // The row type is the inverse of the source item's direction. An Output source is
                // written as Input, and any other direction is written as Output.
                row = CreateRow((c.Direction == eDirection.Output ? eCrossReferenceType.Input : eCrossReferenceType.Output), c);
                table.AddBytes(index + ": " + c.Name, row);
                index++;
            }

            foreach (Connection c in m_CPConnections)
            {
                row = CreateRow(eCrossReferenceType.Input, c);
                table.AddBytes(index + ": " + c.Name, row);
                index++;
            }

            foreach (Connection c in m_SecondaryConnections)
            {
                row = CreateRow(eCrossReferenceType.Secondary, c);
                table.AddBytes(index + ": " + c.Name, row);
                index++;
            }

            foreach (Connection c in m_LocalConnections)
            {
                row = CreateRow(eCrossReferenceType.Local, c);
                table.AddBytes(index + ": " + c.Name, row);
                index++;
            }

            foreach (Connection c in m_ExplicitCPs)
            {
                // Explicit CPs are written with the Local type, the same as device-local
                // connections.
                row = CreateRow(eCrossReferenceType.Local, c);
                table.AddBytes(index + ": " + c.Name, row);
                index++;
            }

            return table;
        }

        private DBTable.ByteArray CreateRow(eCrossReferenceType referenceType, Connection cn)
        {
            // The first word packs the fields as: type in bits 15-14, pot (always 0 here) in bits
            // 13-10, source address in bits 9-5 and target address in bits 4-0. Example: Local
            // (3), source 2, target 5 gives 0xC000 | 0x40 | 5 = 0xC045. Addresses are not masked,
            // so they must stay below 32 to keep to their five bits.
            byte type = (byte)referenceType;
            byte pot = 0;
            ushort srca = (ushort)cn.SourceDevAddress;
            ushort dsta = (ushort)cn.TargetDevAddress;
            ushort attrAA = (ushort)((type << 14) | (pot << 10) | (srca << 5) | dsta);
            // The byte factor is widened to two bytes. A row is therefore four bytes plus the
            // lengths of both reference arrays.
            ushort factor = (ushort)cn.Factor;

            DBTable.ByteArray ret = new DBTable.ByteArray();
            ret.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes(attrAA)));
            ret.AddRange(BaseConverter.SwapBytes(BitConverter.GetBytes(factor)));
            ret.AddRange(cn.SourceReference);
            ret.AddRange(cn.TargetReference);

            return ret;
        }

        private void Initialize(IApplication app)
        {
            m_CountConnections = 0;
            m_NumNVs = 0;
            m_NumCPs = 0;
            m_NVConnections = new List<Connection>();
            m_CPConnections = new List<Connection>();
            m_SecondaryConnections = new List<Connection>();
            m_LocalConnections = new List<Connection>();
            m_ExplicitCPs = new List<Connection>();

            INetworkProfile profile = app.NetworkProfile; 

            foreach (INetworkItem iRun in profile.NetworkItems) 
            {
                // Only items flagged InternalConnected add to the count and produce rows. Every
                // other item is skipped.
                IConnectionItem iItem = iRun as IConnectionItem;

                if (iItem.InternalConnected == false)
                    continue;

                m_CountConnections++;

                // An output network item acts as the source. Its first target forms the main NV or
                // CP row, and each further target becomes a secondary row.
                if (iRun.Direction == eDirection.Output) //source
                {
                    ISource source = iRun as ISource;
                    ITarget firstTarget = null;
                    if (source.Targets != null)
                    {
                        int countTargets = source.Targets.Count;
                        firstTarget = source.Targets[0];
                        for (int i = 1; i < countTargets; i++)
                        {
                            m_SecondaryConnections.Add(new Connection(source, source.Targets[i], app, m_Reference));
                        }
                    }
                    
                    // IsPermanent alone decides whether the main row goes to the CP list or the NV
                    // list.
                    if (iRun.IsPermanent == true)
                    {
                        m_CPConnections.Add(new Connection(source, firstTarget, app, m_Reference));
                        m_NumCPs++;
                    }
                    else
                    {
                        m_NVConnections.Add(new Connection(source, firstTarget, app, m_Reference));
                        m_NumNVs++;
                    }

                }
                else // target
                {
                    // A network item that is not an output acts as a target. It is paired with its
                    // own source and always counted as an NV.
                    ITarget target = iRun as ITarget;
                    ISource source = target.Source;
                    m_NVConnections.Add(new Connection(source, target, app, m_Reference));
                    m_NumNVs++;
                }
            }

            //Local connections
            foreach (IDeviceApplication dApp in app.DeviceApplications)
            {
                // Local pass: a device output counts as local only when its first target is a
                // device item. When it does not, the whole output is skipped here, including its
                // later targets.
                IContainerElement dAppConatiner = (IContainerElement)dApp;
                foreach (IApplicationItem item in dAppConatiner.Outputs)
                {
                    ISource source = (ISource)item;
                    if (source.Targets != null && source.Targets.Count > 0)
                    {
                        int countTargets = source.Targets.Count;
                        ITarget firstTarget = null;
                        firstTarget = source.Targets[0];
                        //if local connection first target is in the local device

                        if (firstTarget is IDeviceItem) //local connection
                        {
                            m_CountConnections++;
                            
                            m_LocalConnections.Add(new Connection(source, firstTarget, app, m_Reference));
                            for (int i = 1; i < countTargets; i++)
                            {
                                m_SecondaryConnections.Add(new Connection(source, source.Targets[i], app, m_Reference));
                            }
                        }
                    }
                }
            }

            //explicit CPs in devices
            foreach (IDeviceApplication dApp in app.DeviceApplications)
            {
                // An explicit CP is passed as both source and target. Connection then gives it a
                // source reference of two zero bytes.
                foreach (IDeviceItem item in dApp.Profile.PermanentItems)
                {
                    if (item.ItemCategory == eItemCategory.EXPLICIT_CP)
                    {
                        m_CountConnections++;
                        m_ExplicitCPs.Add(new Connection(item as ISource, item as ITarget, app, m_Reference));
                    }
                }
            }
        }

        /// <summary>
        /// Resolves everything one row needs when it is constructed, using the compiling dictionary
        /// and the device address lookup. Its properties only return the stored values.
        /// </summary>
        private class Connection
        {
            private byte[] m_SourceReference;
            private byte[] m_TargetReference;
            private byte m_factor;
            private short m_sourceDevAddress;
            private short m_targetDevAddress;
            private byte m_sourceFactor;
            private byte m_targetFactor;
            private ICompilingDictionary m_References;
            private IApplication m_application;
            private string m_name;
            private eDirection m_Direction;

            public Connection(ISource src, ITarget trg, IApplication application, ICompilingDictionary references)
            {
                m_application = application;
                m_References = references;
                IApplicationItem srcItem = src as IApplicationItem;
                m_sourceFactor = srcItem.Type.TypeInfo.Factor;
                // The target factor is also taken from the source item's type, so both factor
                // fields always match.
                m_targetFactor = srcItem.Type.TypeInfo.Factor; //just in case..
                
                // The same object as source and target marks an explicit CP. It gets two zero
                // bytes as its source reference; every other case looks the reference up.
                m_SourceReference = (trg == src) ? (new byte[] { 0, 0 }) : pGetReference(src);
                m_targetDevAddress = pGetDevAddress(trg);
                m_sourceDevAddress = pGetDevAddress(src);   
                m_TargetReference = pGetReference(trg);
                m_factor = pGetFactor(src, trg);
                m_Direction = srcItem.Direction;
                // Gives the row label its "source->target" form.
                m_name = (src as IItem).Name + "->" + (trg as IItem).Name;

            }

            public eDirection Direction
            {
                get
                {
                    return m_Direction;
                }
            }

            public string Name
            {
                get
                {
                    return m_name;
                }
            }

            public byte TargetFactor
            {
                get
                {
                    return m_targetFactor;
                }
            }

            public byte SourceFactor
            {
                get
                {
                    return m_sourceFactor;
                }
            }

            public short TargetDevAddress
            {
                get
                {
                    return m_targetDevAddress;
                }
            }

            public short SourceDevAddress
            {
                get
                {
                    return m_sourceDevAddress;
                }
            }

            public byte Factor
            {
                get
                {
                    return m_factor;
                }
            }

            public byte[] SourceReference
            {
                get { return m_SourceReference; }
            }

            public byte[] TargetReference
            {
                get { return m_TargetReference; }
            }

            /// <summary>
            /// Items that are not device items become null here, and the lookup then returns
            /// address 0, the same value as the first device application.
            /// </summary>
            private short pGetDevAddress(IConnectionItem item)
            {
                short addr = 0;
                IDeviceItem dItem = item as IDeviceItem;
                
                addr = DeviceAddressTranslator.GetDeviceLogicalAddress(m_application, dItem);
                
                return addr;
            }

            /// <summary>
            /// Device to device uses the source type's factor. Device to network asks
            /// NVOFactorGetter, passing the network target's type ID and the source device's type
            /// ID. A network source uses its own type's factor.
            /// </summary>
            private byte pGetFactor(ISource src, ITarget trg)
            {
                byte factor;
                if (src is IDeviceItem)
                {
                    IDeviceItem sItem = src as IDeviceItem;
                    if (trg is IDeviceItem)
                    {
                        factor = sItem.Type.TypeInfo.Factor;
                    }
                    else
                    {
                        INetworkItem nItem = trg as INetworkItem;
                        factor = NVOFactorGetter.GetInstance().GetFactor(true, nItem.Type.ID, sItem.Type.ID);
                    }
                }
                else
                {
                    factor = (src as INetworkItem).Type.TypeInfo.Factor;
                }
                return factor;
            }

            /// <summary>
            /// Network items use the application-level reference and all other items use the
            /// device-level one. A null or empty result trips the assertion and falls back to the
            /// string "0000" before hex conversion.
            /// </summary>
            private byte[] pGetReference(IConnectionItem cItem)
            {
                string reference;
                IItem item = (IItem)cItem;
                if (item is INetworkItem)
                {
                    reference = m_References.GetApplicationReference(item.Key);
                }
                else
                {
                    reference = m_References.GetDeviceLevelReference(item.Key);
                }

                if (String.IsNullOrEmpty(reference))
                {
                    Check.Assert(false, "Error in generating reference for '" + item.Name + "' key: " + item.Key);
                    reference = "0000";
                }
                return BaseConverter.HexToByte(reference);
            }
        
        }

        /// <summary>
        /// Values 0 to 3 fit the two top bits of a row's first word.
        /// </summary>
        private enum eCrossReferenceType
        {
            Input = 0,
            Output,
            Secondary,
            Local
        }
    }
}
