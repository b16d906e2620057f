/*
 * Builds the hardware resources area from an application's resource list as a parent area with a
 * fixed and a variable sub-area, all using area ID 75. The fixed sub-area holds a two-byte header
 * with the resource count, one four-byte descriptor row per resource, and a table of two-byte
 * offsets into the variable data. The variable sub-area holds a 50-byte block per modem and a
 * 2-byte block per RS232 port. The offsets table and the variable data come from separate walks of
 * the same list, so they line up only while both use the same order and the same per-type sizes.
 */
namespace JALBERIO.FX.Compilers.Translators{
	using System;
	using System.Collections.Generic;

    using JALBERIO.Utilities.Converters;
    using JALBERIO.Utilities.DesignByContract;
    using JALBERIO.FX.Common.Database;
    using JALBERIO.Common.Application.Compiler;
	using JALBERIO.Common.Resources;
    using JALBERIO.Common.Application;

	/// <summary>
	/// This class provides the functionality to compile an <see cref="FwDatabase"/> instance into an array of bytes representing the hardware resources area.
	/// </summary>
	public class HwResourcesAreaTranslator : AreaTranslator {
		#region Constants
		
		#region Area Constants
        private const Int32 FX06_HW_RESOURCES_AREA_ID = 75;
		private const String HW_RESOURCES_AREA_DESCRIPTION = "HW Resources Configuration";
		#endregion
		
		#region Config Fields Constants

        /********************************
         * Fixed sub area
         * *****************************/
		private const Int32 DIM_HW_RES_CONFIG_HEADER = 2; // NumResources, Undefined

		/// <summary>
		/// Each descriptor row is four bytes: the export ID at byte 0, byte 1 left at zero, and a
		/// two-byte offset at bytes 2–3.
		/// </summary>
		private const Int32 DIM_HW_RES_DESCRIPTOR = 4; // Type,ptrHwResHeader, reserved, reserved

		private const Int32 DIM_HW_RES_OFFSET_TO_SUB_AREA = 2;
		
		private const Int32 DIM_HW_RES_OFFSET_TO_DATA_STRUCT = 2; // because of the Serial num need 2 bytes

        private const Int32 DIM_HW_MODEM_CONFIGURATION = 2;
        private const Int32 DIM_HW_MODEM_PIN = 8;
        private const Int32 DIM_HW_MODEM_PUK = 8;
        private const Int32 DIM_HW_MODEM_INIT_STRING = 32;
        /// <summary>
        /// Block layout: 2 configuration bytes, the 33-byte init string buffer from byte 2, and the
        /// 9-byte PIN buffer from byte 34; bytes 43–49 are never written and stay zero.
        /// </summary>
        private const Int32 DIM_HW_MODEM_DATA_STRUCT = 50;

        /// <summary>
        /// Size of an RS232 block; the offsets table advances by this for each RS232 resource.
        /// </summary>
        private const Int32 DIM_HW_RS232_CONFIG_PARAM = 2;

		#endregion

        #endregion
		#region Construction
		/// <summary>
        /// Creates a new instance of this class using the provided database
        /// </summary>
        /// <param name="db">A valid instance of <see cref="FwDatabase"/>.</param>
		public HwResourcesAreaTranslator(FwDatabase db):base(db) {
            // Nothing todo
		}
		#endregion

        #region Public methods
        /// <summary>
        /// Translates the provided source into a AreaTranslator
        /// </summary>
        /// <param name="source">A valid instance object containing the structure. The source must be a <see cref="IApplication"/>.</param>
        /// <returns>An instance of <see cref="DBArea"/> class representing the translated hardware resources, or null when there are none.</returns>
		public override DBArea Translate(object source) {

            IApplication application = source as IApplication;
            // Any other source type fails the assertion; a missing or empty resource list returns
            // null, so no area is produced.
            Check.Assert(application != null, "The source must be an IApplication");
            IHWResources oHWResources = application.Resources;

			DBExtendedArea oArea = null;

            if (oHWResources != null && oHWResources.Count > 0) {

                oArea = new DBExtendedArea(FX06_HW_RESOURCES_AREA_ID, eDBArea.HwResources);

                //fixed Area
                DBExtendedArea oHwResourcesFixedArea = new DBExtendedArea(FX06_HW_RESOURCES_AREA_ID, eDBArea.HwResourcesFixed);
                oArea.AddArea(oHwResourcesFixedArea);

                //variable part
                DBExtendedArea oHwResourcesVariableArea = new DBExtendedArea(FX06_HW_RESOURCES_AREA_ID, eDBArea.HwResourcesVariable);
                oArea.AddArea(oHwResourcesVariableArea);

                // The two sub-areas are filled from the same resource list without reading each
                // other's tables.
                pTranslateFixedHwResourcesArea(oHwResourcesFixedArea, oHWResources);
                pTranslateVariableHwResourcesArea(oHwResourcesVariableArea, oHWResources);
            }
			return oArea;
        }
		#endregion

        #region Private methods

        private void pTranslateVariableHwResourcesArea(DBExtendedArea hwResourcesVariableArea, IHWResources hwResources){
            DBTable dataTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.HwResourcesDataTable);

            pBuildHwResourcesVariableInfo(dataTable, hwResources);

            hwResourcesVariableArea.AddTable(dataTable);
        }


        private void pTranslateFixedHwResourcesArea(DBExtendedArea servicesFixedArea, IHWResources hwResources) {
            
            DBTable headerTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.HwResourcesHeaderTable);
            DBTable cfgFieldsTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.HwResourcesConfigFieldsTable);
            DBTable configTable = (DBTable)DatabaseFactory.CreateTable(eDBTable.HwResourcesConfigTable);

            // Tables are filled in header, config, details order and added to the sub-area in that
            // same order.
            pTranslateHeader(headerTable, hwResources);
            pTranslateConfiguration(configTable, hwResources);
            pTranslateConfigurationDetails(cfgFieldsTable, hwResources);

            servicesFixedArea.AddTable(headerTable);
            servicesFixedArea.AddTable(configTable);
            servicesFixedArea.AddTable(cfgFieldsTable);
        }

        /// <summary>
        /// Writes one named byte block per modem or RS232 resource, in list order; resources of any
        /// other kind produce no entry.
        /// </summary>
        private void pBuildHwResourcesVariableInfo(DBTable oHwResourcesVariableSection, IHWResources hwResources)
        {
            // Shared across every modem resource; the init string and PIN buffers are cleared for
            // each modem. A longer init string or PIN than its buffer throws.
            byte[] arrData = new byte[DIM_HW_MODEM_DATA_STRUCT];

            byte[] bModemConfiguration = new byte[DIM_HW_MODEM_CONFIGURATION];
            // One byte larger than the field size, so a string that fills the field still leaves a
            // trailing zero byte in its buffer.
            byte[] bInitString = new byte[DIM_HW_MODEM_INIT_STRING+1];
            byte[] bPin = new byte[DIM_HW_MODEM_PIN+1];
            
            byte[] bRS232Parameters = new byte[2];

            byte bDial, eBaudRate, eAutoBaud, eRingOnNumber, eRetries;//0
            byte eFlowControl, eStopBits, eDataBit,eParity;//1

            String sInitString, sPin;
            
            foreach (IHWResource resource in hwResources)
            {
                if (resource is IModemResource)
                {
                    IModemResource modemResource = (IModemResource)resource;
                    bDial = modemResource.Dial.GetValue<byte>();
                    eBaudRate = modemResource.BoudRate.GetValue<byte>();
                    eAutoBaud = modemResource.AutoBaud.GetValue<byte>();
                    eRingOnNumber = modemResource.RingNumbers.GetValue<byte>();
                    eRetries = modemResource.NumberOfRetries.GetValue<byte>();

                    // Packs dial into bit 7, baud rate into bits 4–6, auto-baud into bit 3 and
                    // ring count into the low bits; for example dial 1, baud 2, auto-baud 1 and
                    // ring 3 give 0x80|0x20|0x08|0x03 = 0xAB.
                    bModemConfiguration[0] = (byte)((bDial << 7) | (eBaudRate << 4) | (eAutoBaud << 3) | (eRingOnNumber));
                    // Retries go into the top three bits; 3 retries give 0x60.
                    bModemConfiguration[1] = (byte)(eRetries <<5);

                    bModemConfiguration.CopyTo(arrData, 0);

                    sInitString = modemResource.InitString.Value.ToString();
                    // Clearing first stops a shorter init string from keeping bytes left by an
                    // earlier modem.
                    Array.Clear(bInitString, 0, bInitString.Length);
                    BaseConverter.StringToByte(sInitString).CopyTo(bInitString, 0);
                    
                    bInitString.CopyTo(arrData, 2);

                    sPin = modemResource.CardPin.Value.ToString();
                    Array.Clear(bPin, 0, bPin.Length);
                    BaseConverter.StringToByte(sPin).CopyTo(bPin, 0);
                    bPin.CopyTo(arrData, 34);

                    // The same arrData array is passed for every modem, refilled each time.
                    oHwResourcesVariableSection.AddBytes(resource.Name, arrData);

                }
                else if (resource is IRS232Resource)
                {
                    IRS232Resource RS232Resource = (IRS232Resource)resource;
                    eBaudRate = RS232Resource.BoudRate.GetValue<byte>();
                    eFlowControl = RS232Resource.FlowControl.GetValue<byte>();
                    eStopBits = RS232Resource.StopBits.GetValue<byte>();
                    eDataBit = RS232Resource.DataBits.GetValue<byte>();
                    eParity = RS232Resource.Parity.GetValue<byte>();

                    bRS232Parameters[0] = eBaudRate;
                    // Flow control goes into bits 5 and up, stop bits into 3–4, data bits into 2
                    // and parity into 0–1; for example 1, 1, 1, 2 give 32+8+4+2 = 0x2E.
                    bRS232Parameters[1] = (byte)((eFlowControl << 5) | (eStopBits << 3) | (eDataBit << 2) | (eParity));

                    oHwResourcesVariableSection.AddBytes(resource.Name, bRS232Parameters);
                }
            }
        }
        /// <summary>
        /// Records, for each resource, where its block starts in the variable data: RS232, modem,
        /// RS232 give offsets 0, 2 and 52.
        /// </summary>
        private void pTranslateConfigurationDetails(DBTable oCfgFieldsTable, IHWResources hwResources){
            byte[] bOffsetArray = new Byte[2];

			Int32 iOffset = 0;                                                    

			foreach (IHWResource resource in hwResources) {
				
                // The offset is written before it advances, so each entry points at the start of
                // its own block; Convert.ToUInt16 throws once the offset passes 65535.
                bOffsetArray = BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iOffset)));
                oCfgFieldsTable.AddBytes(resource.Name,bOffsetArray);

                // Resources of any other type advance nothing, so the next resource gets the same
                // offset.
                if (resource.Type == eResourceType.RS232) {
                    iOffset += DIM_HW_RS232_CONFIG_PARAM;
                }
                else if (resource.Type == eResourceType.Modem) {
                    iOffset += DIM_HW_MODEM_DATA_STRUCT;
                }
			}
   
        }
        private void pTranslateConfiguration(DBTable oConfigurationTable, IHWResources hwResources){
            Byte[] Row7Bytes = new byte[DIM_HW_RES_DESCRIPTOR];
            Byte[] bOffsetArray = new Byte[2];

            // Starts past the header and all descriptor rows, then grows by 2 per row: with 3
            // resources, 2 + 4×3 = 14, then 16 and 18.
            Int32 iOffset = 0;
            
            //
            // Calcolate the offset of the configuration parameters
            //
            iOffset = DIM_HW_RES_CONFIG_HEADER + (DIM_HW_RES_DESCRIPTOR * hwResources.Count);
            //
            // Fill object table with global information
            //
            foreach (IHWResource resource in hwResources)
            {
                // The row buffer is reused for each resource; only bytes 0, 2 and 3 are rewritten,
                // and the export ID keeps only its low byte.
                Row7Bytes[0] = (byte)resource.ExportID;
                
                bOffsetArray = BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iOffset)));
                bOffsetArray.CopyTo(Row7Bytes, DIM_HW_RES_OFFSET_TO_SUB_AREA);

                //
                // update the offset
                //
                iOffset += DIM_HW_RES_OFFSET_TO_DATA_STRUCT;

                oConfigurationTable.AddBytes(resource.Name, Row7Bytes);
            }
        }
        private void pTranslateHeader(DBTable oHeaderTable, IHWResources hwResources){
            // Counts above 255 wrap, since only the low byte is kept.
            oHeaderTable.Add("Num. Of resources", (Byte)hwResources.Count);
            oHeaderTable.Add("Unused", (Byte)0);
        }
        #endregion
    }
}
