/*
 * Builds the NV table: one six-byte entry per externally connected volatile device item, under a
 * two-byte header holding the table version and the entry count. Translate filters the profile's
 * volatile items and, unless the device is a slave, orders them by the export index of their
 * application-profile terminal. Each kept item gets a new ExportIndex equal to its list position,
 * and items left out get -1. CompileSingleNV encodes each entry from a running byte offset that is
 * kept separately for inputs and outputs. The header is attached as a calculator, so it is
 * computed from the finished table.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.FX.Common.Database;

using JALBERIO.Common.Objects;
using JALBERIO.Common.Macro;

using JALBERIO.Common.Items;
using JALBERIO.Common.Application;
using System.Collections;
using JALBERIO.Common.Network;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.FX.Common;
namespace JALBERIO.FX.Compilers.Translators
{
    public class NVTranslator : TableTranslator
    {
        public const int DB_NVs_TABLE_HEADER_SIZE = 2;
        public const byte NVS_DEF_TABLE_VERSION = 0; 

	    /// <summary>
	    /// When true, the items keep profile order and are not sorted by NvComparer.
	    /// </summary>
	    private bool m_isSlave;
       
        public NVTranslator( FwDatabase db, bool isSlave): base( db )
        {
            this.m_isSlave = isSlave;
        }

        #region TableTranslator Members
		
		private DBTable.ByteArray CalculateHeader(DBTable table)
		{
			DBTable.ByteArray arrResult = new DBTable.ByteArray(DB_NVs_TABLE_HEADER_SIZE);
			//Aca se definen las cosas del header
			//El primero va Version de la tabla de NVS
			arrResult[0] = NVS_DEF_TABLE_VERSION;
			//El segundo va la cantidad de NV Tabalas
			arrResult[1] = (byte)(table.CountElements);
			// Byte 1 holds the element count cast to a byte, so counts above 255 keep only the low
			// eight bits.
			return arrResult;
		}

        public override DBTable Translate(object source)
        {
			short input = 0;
			short output = 0;
            short pos = 0;

			var application = source as IDeviceApplication;

			var profile = application.Profile;
            long count = 0;
            if ( profile != null && profile.VolatilesItems != null )
            {
                count = profile.VolatilesItems.Count;
            }

            // The table is created with the header size even when there are no items, so an empty
            // profile still yields a header with count 0.
            var table = (DBTable)DatabaseFactory.CreateTable(eDBTable.NV, DB_NVs_TABLE_HEADER_SIZE);

            if ( count > 0 )
            {
                List<IDeviceItem> list = new List<IDeviceItem>();
                foreach ( IDeviceItem devItem in profile.VolatilesItems )
                {
                    if ( ( devItem.Type != null ) && ( (IConnectionItem)devItem ).ExternalConnected )
                    {
                        list.Add( devItem );
                    }
                    else
                    {
                        // Items without a type or an external connection get no entry and are
                        // marked with ExportIndex -1.
                        devItem.ExportIndex = -1;
                    }
                }

                if ( !m_isSlave )
                {
                    list.Sort( new NvComparer() );
                }
                pos = 0;
                // Inputs and outputs share one position counter for ExportIndex but keep separate
                // byte offsets. Example: an input of length 2, an output of length 1 and an input
                // of length 4 get offsets 0, 0 and 2, and ExportIndex values 0, 1 and 2.
                foreach ( IDeviceItem devItem in list )
                {
                    DBTable.ByteArray constToBytes;
                    if ( devItem.Direction == eDirection.Input )
                    {
                        constToBytes = this.CompileSingleNV( devItem, input );
                        table.AddBytes( devItem.Name, constToBytes );
                        input += (short)devItem.Type.Length;
                    }
                    else
                    {
                        constToBytes = this.CompileSingleNV( devItem, output );
                        table.AddBytes( devItem.Name, constToBytes );
                        output += (short)devItem.Type.Length;
                    }
                    if ( devItem != null )
                    {
                        devItem.ExportIndex = pos++; //Calcule el indice para el ID del NO/NI
                    }
                }
            }
            table.AttachHeader(new DBTable.HeaderCalculator(CalculateHeader));
		
            return table;
        }

        /// <summary>
        /// Entry layout: bytes 0 to 1 hold the offset after BaseConverter.SwapBytes and bytes 2 to
        /// 3 the field reference. The reference is zero for inputs; for outputs it is built from
        /// the supplying output's object exec order and index. Byte 4 is the factor and byte 5 the
        /// control byte.
        /// </summary>
        private DBTable.ByteArray CompileSingleNV( IDeviceItem devNV, short offset )
        {
            DBTable.ByteArray result = new DBTable.ByteArray(6);

            byte[] Offset =  new byte[2];
            byte[] Field_Ref =  new byte[2];
            byte attrib;
            byte Factor;

            Offset = BaseConverter.SwapBytes(BitConverter.GetBytes( offset ));

	        if ( devNV.Direction == eDirection.Input )
	        {
		        Field_Ref[0] = 0x00;
		        Field_Ref[1] = 0x00;
		        attrib = (byte)eDirection.Input;
		        Factor = devNV.Type.TypeInfo.Factor;
	        }
	        else
	        {
		        IOutput output = Connector.GetOutputSource( devNV as ITarget );
		        attrib = (byte)eDirection.Output;
                // Without a supplying output, the factor follows the first target. A device item
                // target uses the NV's own type factor, any other target uses the factor looked up
                // for the NV type against itself, and an NV with no targets gets 0.
                if (output != null)
				{
					IAppObject appObject = output.ContainerObject;
					Field_Ref = ReferenceGenerator.BuildItemReference(eRefType.OutputSupply, appObject.ExecOrder, (short)output.Index);
					Factor = NVOFactorGetter.GetInstance().GetFactor( m_Database is FwDistributedDatabase, devNV.Type.ID, output.Type.ID );
				}
                else
                {
					ISource src = (ISource)devNV;
					if ( src.Targets != null && src.Targets.Count > 0 )
					{
						if ( src.Targets[0] is IDeviceItem )
						{
							Factor = devNV.Type.TypeInfo.Factor;
						}
						else
						{
							Factor = NVOFactorGetter.GetInstance().GetFactor( m_Database is FwDistributedDatabase, devNV.Type.ID, devNV.Type.ID );
						}
					}
					else
					{
						Factor = 0; 
					}

				}
			}

            // Control ORs the direction value with the type length shifted left by 2; a length of
            // 3 gives 0x0C ORed with the direction value.
            var Control = (byte) (attrib | (byte)((byte)(devNV.Type.Length) << 2));

            result.CopyRange(0, Offset);
            result.CopyRange(2, Field_Ref);
            result[4] = Factor;
            result[5] = Control;
            return result;
        }
        #endregion

        #region Inner Class
            /// <summary>
            /// Orders items by the ExportIndex of the network item behind their application-profile
            /// terminal, reached through ITarget for inputs and through ISource for outputs.
            /// </summary>
            private class NvComparer : IComparer<IDeviceItem>
            {
                #region IComparer<IDeviceItem> Members

                public int Compare( IDeviceItem x, IDeviceItem y )
                {
                    int pos_x = this.GetPosition( x );
                    int pos_y = this.GetPosition( y );
                    return pos_x.CompareTo( pos_y );
                }

                #endregion

                private int GetPosition( IDeviceItem di )
                {
                    INetworkItem net;

                    if ( di.Direction == eDirection.Input )
                    {
                        ITarget t = di as ITarget;
                        net = ( t.ApplicationProfileTerminalItem as INetworkItem );
                    }
                    else
                    {
                        ISource s = di as ISource;
                        net = ( s.ApplicationProfileTerminalItem as INetworkItem );
                    }
                    return net.ExportIndex;
                }
            }
        #endregion
    }
}
