using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Compilers.Objetcs
{
    /// <summary>
    /// Gestisce la compilazione degli oggetti N2 Gateway.
    /// </summary>
    public class N2GatewayCompiler : N2ObjectCompiler
    {
        /// <summary>
        /// Matches ConnectedDevices = 1 set in BuildItem.
        /// </summary>
        private const byte K_NUM_DEVICES = 1;            // Size of the local device list (N2 gateway)
        private const string K_ADDRESS_INPUT_NAME = "Address";
        private const string K_ENABLE_INPUT_NAME = "Disable";
        private const string K_ADDRESS_INPUT_COMPATIBLE_LIST = "10175";
        private const string K_ENABLE_INPUT_COMPATIBLE_LIST = "10149";

        private IObjectItem m_oInputAddress = null;
        private IObjectItem m_oInputEnable = null;
        private IGwObject m_oGwObject;
        
        /// <summary>
        /// Costruttore.
        /// </summary>
        public N2GatewayCompiler() :
            base()
        {
        }

        /// <summary>
        /// Costruisce l'oggetto BuilObjInfo a partire dal IAppObject
		/// </summary>
		/// <param name="appObj">IAppObject</param>
		/// <returns>BuildObjInfo</returns>
		protected override N2ObjectInfo BuildItem(IAppObject appObj)
        {
            N2ObjectInfo oObject = new N2ObjectInfo();
            // All members set here are reused by CompileDeviceInfo and CalculateDDBLength, so each
            // instance compiles one object at a time.
            this.m_oGwObject = appObj as IGwObject;

            oObject.ConnectedDevices = 1;
            // 5 bytes of fixed CDB: the device descriptor written by CompileDeviceInfo.
            oObject.FixCDBLen = 5;

            // Il secondo Ingresso è l'Enable
            // Il primo Ingresso è l'Address 
            m_oInputAddress = appObj.Inputs[0];
            // Needs at least two inputs, or this throws.
            m_oInputEnable = appObj.Inputs[1];

            // Gli ALTRI  Ingressi li Aggiungo ai NumInputs (devo controllare se sono connessi) NON aggiungo gli Ingressi Address e Enable
            foreach (IInput oInput in appObj.Inputs)
            {
                ITarget oTarget = oInput as ITarget;
                // The cast through ITarget throws if an input does not implement it.
                bool bIsCon = ((oTarget.Source != null) ? true : false);

                // Only connected inputs count, and the address and enable inputs are excluded.
                // This filter must stay identical in CalculateDDBLength.
                if (bIsCon && (oInput != m_oInputAddress) && (oInput != m_oInputEnable))
                {
                    oObject.NumInputs += 1;
                    oObject.VariableItems.Add(oInput);
                }
            }
            // Gli ALTRI  Attributi di Tipo Output li Aggiungo ai NumOutput
            foreach (IOutput oOutput in appObj.Outputs)
            {
                // Every output is counted, connected or not.
                oObject.NumOutputs += 1;
                oObject.VariableItems.Add(oOutput);
            }

            // Gli ALTRI  Attributi li Aggiungo ai NumAttributes
            foreach (IAttribute oAttribute in appObj.Attributes)
            {
                oObject.NumAttributes += 1;
                oObject.VariableItems.Add(oAttribute);
                // 4 bytes of item header plus the value length, the same size that pCompileN2Item
                // writes for an attribute.
                oObject.AttributesSize += 4 + oAttribute.Type.Length;

            }


            return oObject;
        }

		/// <summary>
		/// Compila la parte di CBD riservata al device
		/// </summary>
		/// <param name="objInfo">BuildObjInfo oggetto intermedio</param>
		/// <returns>I byte del descrittore del device.</returns>
		protected override byte[] CompileDeviceInfo(N2ObjectInfo objInfo)
        {
            byte[] deviceDescriptor = new byte[5];

            if (m_oInputAddress == null)
            {
                deviceDescriptor[0] = 0;
                deviceDescriptor[1] = 0;
            }
            else
            {
                // Copies the first two raw bytes. Raw must hold at least two.
                deviceDescriptor[0] = m_oInputAddress.FWInfo.Raw[0];
                deviceDescriptor[1] = m_oInputAddress.FWInfo.Raw[1];
            }

            if (m_oInputEnable == null)
            {
                deviceDescriptor[3] = 0;
                deviceDescriptor[4] = 0;
            }
            else
			{
				deviceDescriptor[3] = m_oInputEnable.FWInfo.Raw[0];
                deviceDescriptor[4] = m_oInputEnable.FWInfo.Raw[1];
			}

            // Byte 2 holds the gateway's bus address truncated to a byte. The cast throws unless
            // GatewayDevice is an ILocalBusDevice.
            deviceDescriptor[2] = (byte) ((ILocalBusDevice)this.m_oGwObject.GatewayDevice).Address;

            return deviceDescriptor;
        }

        /// <summary>
        /// Get the N2Open polling mode override bit value
        /// </summary>
        /// <param name="oN2ObjectItem">N2 Object Item</param>
        /// <returns>true if N2override bit value is 1, false otherwise</returns>
        protected override bool GetOverrideBitValue(IN2ObjectItem oN2ObjectItem)
        {
            return (oN2ObjectItem.ProtocolCommand == eN2ProtocolCommand.ReadOverride);
        }

        /// <summary>
        /// CalculateDDBLength.
        ///
        /// calcola la lunghezza totale del DDB e la restituisce
        /// </summary>
        /// <param name="appObj">IAppObject</param>
        /// <param name="objInfo">BuildObjInfo</param>
        /// <returns>La lunghezza del DDB.</returns>
        protected override short CalculateDDBLength(IAppObject appObj, N2ObjectInfo objInfo)
        {
            int nVarHdrSize;
            // One bit per input, rounded up. Example: 9 inputs need 2 bytes.
            int nPosBitsSize = (objInfo.NumInputs + 7) / 8;            // one bit/point (round to a byte boundary)
            int nOutBitsSize = (objInfo.NumOutputs + 7) / 8;
            int nAreaRdSize = 0;
            int nInSizeArea1 = 0, nOutSizeArea1 = 0;

            foreach (IInput oInput in appObj.Inputs)
            {
                IN2ObjectItem oN2Item = (IN2ObjectItem)oInput;
                ITarget oTarget = oInput as ITarget;
                bool bIsCon = ((oTarget.Source != null) ? true : false);

                if (bIsCon && (oInput != m_oInputAddress) && (oInput != m_oInputEnable))
                {
                    // Each connected input is looked up twice in XML, once for its size ID and
                    // once for its size.
                    nAreaRdSize += this.GetSizeArea1(GetN2ItemSizeID(oN2Item));
                }
            }

            nOutSizeArea1 = 0;
            nInSizeArea1 = 0;
            foreach (IOutput oOutput in appObj.Outputs)
            {
                IN2ObjectItem oN2Item = (IN2ObjectItem)oOutput;
                nOutSizeArea1 += this.GetSizeArea1(GetN2ItemSizeID(oN2Item));
                // The output sizes are added twice in the total, once in the header term and once
                // as nInSizeArea1.
                nInSizeArea1  += this.GetSizeArea1(GetN2ItemSizeID(oN2Item));
            }

            // Variable DDB length is computed from the end of the header to and of application data
            // Header size uses "int" data type here to preserve next addition precision
            nVarHdrSize = DDB_HEAD_FIX + (objInfo.NumOutputs * 2) + nOutSizeArea1;
            // Variable DDB data size also always has an even number of bytes
            if ((nVarHdrSize % 2) != 0) nVarHdrSize++;

            // Example: header 24, ShDB 10, fixed 6, 1 bit byte per side, reads 8 and outputs 12
            // gives 62.
            int nDDBLen = nVarHdrSize + appObj.FwDimension.ShDB + DDB_HEAD_FIX + nPosBitsSize + nOutBitsSize + nAreaRdSize + nInSizeArea1;

            // Variable DDB data size also always has an even number of bytes
            if ((nDDBLen % 2) != 0) nDDBLen++;

            // Truncates silently above 32767.
            return (short)nDDBLen;
        }
	}
}
