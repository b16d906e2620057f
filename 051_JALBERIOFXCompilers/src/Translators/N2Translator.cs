/*
 * Builds the byte image of the N2 descriptor table, in a standard or an extended layout, from the
 * N2 protocol profile of an application. Translate reads the device's export mode and the N2
 * profile, then calls CompileN2TableStandard or CompileN2TableExtended, or takes a default table
 * from the factory when the profile is absent. Each compile method makes two passes over the
 * regions. The first pass writes one count byte per region and adds up the slots; the second lays
 * out four bytes per point slot. pCalculatePointIntoRegion sizes each region, pSortArray places
 * points by object number, and pCompileN2Point encodes each slot.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FX.Common.Database;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Utilities.Converters;
using JALBERIO.Common.Application;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Common;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Types;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Compilers.Translators
{
    /// <summary>
    /// The table type is fixed at construction, so one instance compiles only one of the two N2
    /// tables.
    /// </summary>
    public class N2Translator : TableTranslator
    {
        #region Ttribues

            private const string N2_TABLE = "N2 Descriptor Table";

            // Dimentions of descriptor
            private const int DIM_TYPE = 1;
            private const int DIM_EXPORTINDEX = 1;
            private const int DIM_OFFSET = 1;
            private const int DIM_FACTOR = 1;
            /// <summary>
            /// Bytes per point slot, equal to the four one-byte fields built by pCompileN2Point;
            /// the copy loops advance nOffset by a literal 4, so the two values must stay in step.
            /// </summary>
            private const int DIM_POINT = 4;

            // Total dimention
            private const int DIM_REGION = 3;
            /// <summary>
            /// DIM_REGION holds one count byte for each of the three regions of the standard table.
            /// DIM_REGION_EXT is the header of the extended table: byte 0 stays zero, bytes 1 to 3
            /// take the counts and the rest are zero.
            /// </summary>
            private const int DIM_REGION_EXT = 8;

            //Type of N2 Table
            private eDBTable m_TableType;

        #endregion Ttribues

        public N2Translator( FwDatabase db, eDBTable tableType )
            : base( db )
        {
            // Only the standard and extended N2 types are accepted; the switches in Translate have
            // no branch for any other value.
            Check.Assert(tableType == eDBTable.N2 || tableType == eDBTable._N2_Extended_Table , "Invalid table type");

            m_TableType = tableType;
        }

        public override DBTable Translate( object source )
        {
            IApplication application = source as IApplication;
            JALBERIO.Utilities.DesignByContract.Check.Assert( application != null, "The source must be an IApplication" );

            DBTable tableResult = null;

            // Get the compile mode
            eCompileTableMode compileMode = this.pGetCompileMode( application );

            // Get the N2Profile
		    IN2FXProfile oProfile = application.NetworkProfile.GetProtocolProfile( eProtocolProfiles.N2Open ) as IN2FXProfile;

            // Without an N2 profile, a default table of the requested type comes straight from the
            // factory and no regions are read.
            if ( oProfile != null )
            {
                // The standard table is built in any mode except Disabled. The extended table is
                // built only in ExtendedOptimized mode, and then always with optimization on. In
                // every other case tableResult stays null and null is returned.
                switch ( m_TableType )
                {
                    case eDBTable.N2:
                        if ( compileMode != eCompileTableMode.Disabled )
                            tableResult = this.CompileN2TableStandard( oProfile );
                        break;
                    case eDBTable._N2_Extended_Table:
                        if ( compileMode == eCompileTableMode.ExtendedOptimized )
                            tableResult = this.CompileN2TableExtended( oProfile, true );
                        break;
                }
            }
            else
            {
                switch ( m_TableType )
                {
                    case eDBTable.N2:
			            tableResult = (DBTable)DatabaseFactory.CreateTable( m_TableType, "000000" );
                        break;
                    case eDBTable._N2_Extended_Table:
                        tableResult = (DBTable)DatabaseFactory.CreateTable( m_TableType, "0000000000000000" );
                        break;
                }
            }
        
            return tableResult;
        }

        /// <summary>
        /// Layout: three count bytes in the order Region_3, Region_2, Region_1, then four bytes per
        /// slot in the same region order. Example: Region_3 with slots 0 to 1, no Region_2 and
        /// Region_1 with slots 0 to 2 give counts 2, 0, 3 and a table of 3 + 5 * 4 = 23 bytes.
        /// </summary>
        public DBTable CompileN2TableStandard( IN2FXProfile oProfile )
        {
            DBTable oTable;
            byte[] bySingleTypeBytes, byResultSection, byResultTable;
			byte[] byTypes = new byte[DIM_TYPE];

			IN2Point oPoint;
			IN2Region oRegion;

			int nbPointRegion;
			int nbPointOnNet;
			nbPointOnNet = 0;
            int nOffset = 0;
			IN2Point[] points = new IN2Point[1];
			byResultSection = new byte[DIM_REGION];

			if ( oProfile != null )
			{
				// Extract types sub-section and points section
				for ( int nIndexType = (int)eN2Type.Region_3; nIndexType >= (int)eN2Type.Region_1; nIndexType-- )
				{
					eN2Type eCurrentType = (eN2Type)nIndexType;
					oRegion = oProfile.GetN2Region( eCurrentType ) ;
					if ( oRegion != null )
					{
						// The count is the highest on-network object number plus one, not the
						// number of points, so unused numbers below it still take a slot.
						nbPointRegion = this.pCalculatePointIntoRegion( oRegion );
						// The total sizes the table, while the byte written below keeps only the
						// low eight bits of the region count.
						nbPointOnNet += nbPointRegion;
					}
					else
						nbPointRegion = 0;

					// Put the number of points of the current region
					byTypes[0] = (byte)nbPointRegion;

					// copy
					byTypes.CopyTo( byResultSection, nOffset );
					// After this loop nOffset equals DIM_REGION, and the point pass continues from
					// it, so the points follow the count bytes directly.
					nOffset++;
				}

				// Calculate the size of table
				int nSizeTable = DIM_REGION + nbPointOnNet * DIM_POINT;
				byResultTable = new byte[nSizeTable];

				// Copy types sub-section
				byResultSection.CopyTo( byResultTable, 0 );

				// Copy points section
				for ( int nIndexType = (int)eN2Type.Region_3; nIndexType >= (int)eN2Type.Region_1; nIndexType-- )
				{
					// Regions are revisited in the same descending order as the count pass, so
					// each region's slots line up with its count byte.
					oRegion = oProfile.GetN2Region( (eN2Type)nIndexType ) ;
					if ( oRegion != null )
					{
						// Sort array of points
						nbPointRegion = this.pCalculatePointIntoRegion( oRegion );
						if ( nbPointRegion > 0 )
						{
							// pSortArray replaces points with an array whose length is the region
							// count, so the inner loop writes exactly the slots sized in the first
							// pass; null entries encode as four zero bytes.
							this.pSortArray( oRegion, ref points );
							for ( int nIndexPoint = 0; nIndexPoint <= ( points.Length - 1 ); nIndexPoint++ )
							{
								oPoint = points[nIndexPoint];

								// Compile the point
                                    bySingleTypeBytes = this.pCompileN2Point( oPoint , DIM_POINT);

                                // and Copy
                                bySingleTypeBytes.CopyTo( byResultTable, nOffset );
								nOffset += 4;
							}
						}
					}
				}
			}
			else
			{
				// If Points registers are not present, Fill table with 0.
				for ( int nIndexType = (int)eN2Type.Region_3; nIndexType >= (int)eN2Type.Region_1; nIndexType-- )
				{
					nbPointRegion = 0;
					byTypes[0] = (byte)nbPointRegion;
					byTypes.CopyTo( byResultSection, nOffset );
					nOffset++;
				}

				// With no profile, the table is only the three zero count bytes.
				int nSizeTable = DIM_REGION;
				byResultTable = new byte[nSizeTable];
				byResultSection.CopyTo( byResultTable, 0 );
			}

            // All bytes go into one element named N2Table.
            oTable = DatabaseFactory.CreateTable( eDBTable.N2 ) as DBTable;
            oTable.AddBytes( "N2Table", byResultTable );
 
			return oTable;
        }

        /// <summary>
        /// Regions go in ascending order here, from Region_1 to Region_3, the reverse of the
        /// standard layout. With bOptimized, Region_3 is never read: its count byte is written as 0
        /// and it adds no slots, so only points of Region_1 and Region_2 are encoded.
        /// </summary>
        public DBTable CompileN2TableExtended( IN2FXProfile oProfile, bool bOptimized )
        {
            byte[] byNumberPoint, byResultSection = null, byResultTable = null;
		    int nbPointRegion;
		    int nbPointOnNet = 0;
            DBTable oTable;

		    nbPointRegion = 0;
		    byNumberPoint = new byte[DIM_OFFSET];
            byResultSection = new byte[DIM_REGION_EXT];

            // set first byte
            byResultSection[0] = 0;
            // Count bytes start at index 1 because byte 0 is kept zero; after the loop nOffset is
            // 4 and the point pass continues from there.
            int nOffset = 1;

            if ( oProfile != null )
		    {
                for ( eN2Type eType = eN2Type.Region_1; eType <= eN2Type.Region_3; eType++ )
                {
                    nbPointRegion = 0;

                    if ( bOptimized )
                    {
                        if ( eType == eN2Type.Region_1 || eType == eN2Type.Region_2 )
                        {
                            IN2Region oRegion = oProfile.GetN2Region( eType );
                            if ( oRegion != null )
                                nbPointRegion = this.pCalculatePointIntoRegion( oRegion );
                        }
                    }
                    else
                    {
                        IN2Region oRegion = oProfile.GetN2Region( eType );
                        if ( oRegion != null )
                            nbPointRegion = this.pCalculatePointIntoRegion( oRegion );
                    }
                    
                    nbPointOnNet += nbPointRegion;

                    // Put the number of points of the current region
                    byNumberPoint[0] = (byte)nbPointRegion;

                    // copy point subsection of each type
                    byNumberPoint.CopyTo( byResultSection, nOffset );
                    nOffset++;
                }

				// Calculate the size of extended table
				int nSizeTable = DIM_REGION_EXT + nbPointOnNet * DIM_POINT;
				byResultTable = new byte[nSizeTable];

				// Copy subsection of region types
				byResultSection.CopyTo( byResultTable, 0 );

                for ( eN2Type eType = eN2Type.Region_1; eType <= eN2Type.Region_3; eType++ )
                {
                    IN2Point[] points = new IN2Point[1];

                    if ( bOptimized )
                    {
                        if ( eType == eN2Type.Region_1 || eType == eN2Type.Region_2 )
                        {
                            IN2Region oRegion = oProfile.GetN2Region( eType );
                            if ( oRegion != null )
                            {
                                nbPointRegion = this.pCalculatePointIntoRegion( oRegion );
                                if ( nbPointRegion > 0 )
                                {
                                    // Sort array of points
                                    this.pSortArray( oRegion, ref points );
                                    
                                    // fill array
                                    for ( int nIndexPoint = 0; nIndexPoint <= ( points.Length - 1 ); nIndexPoint++ )
                                    {
                                        IN2Point oPoint = points[nIndexPoint];

                                        // Compile the point
                                        byResultSection = this.pCompileN2Point( oPoint, DIM_POINT );

                                        // and Copy
                                        byResultSection.CopyTo( byResultTable, nOffset );
                                        nOffset += 4;
                                    }//Point
                                }
                            }
                        }
                    }
                    else
                    {
                        IN2Region oRegion = oProfile.GetN2Region( eType );
                        if ( oRegion != null )
                        {
                            nbPointRegion = this.pCalculatePointIntoRegion( oRegion );
                            if ( nbPointRegion > 0 )
                            {
                                // Sort array of points
                                this.pSortArray( oRegion, ref points );

                                // fill array
                                for ( int nIndexPoint = 0; nIndexPoint <= ( points.Length - 1 ); nIndexPoint++ )
                                {
                                    IN2Point oPoint = points[nIndexPoint];

                                    // Compile the point
                                    byResultSection = this.pCompileN2Point( oPoint, DIM_POINT );

                                    // and Copy
                                    byResultSection.CopyTo( byResultTable, nOffset );
                                    nOffset += 4;
                                }//Point
                            }
                        }
                    }
                }
            }
            else
            {
                // If Points registers are not present, Fill table with 0.
                for ( eN2Type eType = eN2Type.Region_1; eType <= eN2Type.Region_3; eType++ )
                {   
                    nbPointRegion = 0;
                    byNumberPoint[0] = (byte)nbPointRegion;
                    byNumberPoint.CopyTo( byResultSection, nOffset );
                    nOffset++;
                }

                // With no profile, the table is just the DIM_REGION_EXT header, all zero.
                byResultTable = new byte[DIM_REGION_EXT];
                byResultSection.CopyTo( byResultTable, 0 );
            }

            oTable = DatabaseFactory.CreateTable( eDBTable._N2_Extended_Table ) as DBTable;
            oTable.AddBytes( "N2ExtendedTable" , byResultTable );

            return oTable;
        }

        #region Private methods
        /// <summary>
        /// Get N2 configuration Mode.
        /// </summary>
        private eCompileTableMode pGetCompileMode( IApplication app )
        {
		    // The mode comes from the device of the first device application only; the N2
		    // configuration from the factory repository decides it for that device.
		    IDevice oDevice = ((IDeviceApplication)app.DeviceApplications[0]).Device;

		    IN2Factory oFactory = JALBERIO.FX.Common.FactoryRepository.GetFactory<IN2Factory>();
		    IN2Configuration oN2Config = oFactory.CreateN2Configuration();
		    eCompileTableMode compileMode = oN2Config.GetExportMode( oDevice );

            return compileMode;
        }

        /// <summary>
        /// Create table of points for file n2.cnf
        /// </summary>
		private byte[] pCompileN2Point( IN2Point oPoint, int nDim )
        {
            // Byte 0 packs 0x80 for a permanent item, plus 0x10 times the type length, ORed with
            // bits 8 to 11 of the root item's ExportIndex. Byte 1 is the low byte of that index,
            // byte 2 is the item offset and byte 3 is the N2 factor. Example: a permanent item of
            // length 2 with index 0x123 gives bytes A1 23.
            byte byStatusBit;
            short iExportIndexToApp;
            byte byOne;
            byte byZero;

            byte[] arrResult = new byte[nDim];
		    
            // A null point, which pSortArray leaves at unused object numbers, encodes as four zero
            // bytes.
            if ( oPoint == null )
		    {
			    byStatusBit   = 0;
			    iExportIndexToApp    = 0;
			    byOne    = 0;
			    byZero     = 0;
		    }
		    else
		    {
			    INetworkItem oItem       = oPoint.Item;
			    var oApplicationItem   = oItem.RetrieveRoot() as INetworkItem;
			    
			    byStatusBit = (byte)(oPoint.Item.IsPermanent ? 0x80 : 0x00);
			    byStatusBit = (byte)( byStatusBit + 0x10 * oItem.Type.Length );
			    // The export index is read from the root of the item's tree, not from the item
			    // itself.
			    iExportIndexToApp = ( oApplicationItem).ExportIndex;
			    byOne = (byte)oItem.Offset;
			    // The factor lookup depends on whether the database is distributed and on the
			    // item's type ID.
			    byZero = NVOFactorGetter.GetInstance().GetN2Factor( m_Database is FwDistributedDatabase, oItem.Type.ID );

		    }

            // The 0x0F00 mask drops any index bits above bit 11.
            byte odd = (byte)( ( iExportIndexToApp & 0x0F00 ) >> 8 );
		    byte even = (byte)( iExportIndexToApp & 0x00FF );

		    arrResult[0] = (byte)( byStatusBit | odd );
		    arrResult[1] = even;
		    arrResult[2] = byOne;
		    arrResult[3] = byZero;

		    return arrResult;
        }

        /// <summary>
        /// Calculate number of point into one particular region
        /// </summary>
        private int pCalculatePointIntoRegion( IN2Region oRegion )
        {
		    int nIndexMaxPoint = 0;
		
		    // Example: on-network points numbered 0, 2 and 5 give 6. A region with no on-network
		    // points gives 0, and points off the network never count.
		    foreach ( IN2Point oPoint in oRegion.Points ) 
		    {
			    if ( oPoint.OnTheNetwork && oPoint.ObjectNumber >= nIndexMaxPoint )
			    {
				    nIndexMaxPoint = oPoint.ObjectNumber + 1;
			    }

		    }
		    return nIndexMaxPoint;
        }

        /// <summary>
        /// Builds an array sized by pCalculatePointIntoRegion and stores each on-network point at
        /// its ObjectNumber; numbers without a point stay null. In the example above, indexes 1, 3
        /// and 4 are null. Two points with the same number leave the later one in the slot.
        /// </summary>
        private void pSortArray( IN2Region oRegion, ref IN2Point[] oSortedRegion )
        {
            oSortedRegion = new IN2Point[this.pCalculatePointIntoRegion(oRegion)];

            foreach ( IN2Point oPoint in oRegion.Points )
            {
                if ( oPoint.OnTheNetwork )
                {
                    oSortedRegion[oPoint.ObjectNumber] = oPoint;
                }
            }
        }

        #endregion
    }
}
