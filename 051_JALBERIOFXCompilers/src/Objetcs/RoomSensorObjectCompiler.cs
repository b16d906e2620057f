using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;

namespace JALBERIO.FX.Compilers.Objetcs
{
    /// <summary>
    /// Gestisce la compilazione degli oggetti di Sensori N2.
    /// </summary>
    public class RoomSensorObjectCompiler : N2ObjectCompiler
    {
        #region Construttore/Deinizializzatore

		/// <summary>
		/// Costruttore.
		/// </summary>
		public RoomSensorObjectCompiler() :
			base()
		{
		}

		#endregion

		#region Metodi Privati

		/// <summary>
		/// Costruisce l'oggetto BuilObjInfo a partire dal IAppObject
		/// </summary>
		/// <param name="appObj">IAppObject</param>
		/// <returns>BuildObjInfo</returns>
		protected override N2ObjectInfo BuildItem(IAppObject appObj)
		{
			IRoomSensor oRoomSensor = appObj as IRoomSensor;
			N2ObjectInfo oObject = new N2ObjectInfo();

			// The device count comes from the sensor. The cast fails with null if appObj is not an
			// IRoomSensor.
			oObject.ConnectedDevices = oRoomSensor.NumOfConnectedDevice;
            foreach (IInput oInput in appObj.Inputs)
            {
                if (oInput is IN2ObjectItem)
                {
                    if (oInput.IsConnected)
                    {
                        oObject.NumInputs += 1;
                        oObject.VariableItems.Add(oInput);
                    }
                }
                else
                {
                    // Non-N2 inputs are fixed configuration. Their sizes add to FixCDBLen and
                    // their offsets place them in the 5-byte descriptor.
                    oObject.FixCDBLen += oInput.FWInfo.Size;
                    oObject.FixedItems.Add(oInput);
                }
            }

            // Considero gli OUTPUT fino all'ultimo connesso o visibile
            for (int i = 0; i < appObj.Outputs.Count; i++)
            {

                // NumOutputs is the index of the last connected or visible output plus 1, so
                // hidden, unconnected outputs before it are still sent.
                if ((appObj.Outputs[i].IsConnected) || (((IInternalItem)appObj.Outputs[i]).IsUIVisible))
                    oObject.NumOutputs = (byte)(i + 1);
            }
            for (int i = 0; i < oObject.NumOutputs; i++)
            {
                oObject.VariableItems.Add(appObj.Outputs[i]);
            }

            // Gli ALTRI  Attributi li Aggiungo ai NumAttributes
            foreach (IAttribute oAttribute in appObj.Attributes)
            {
                if (oAttribute is IN2ObjectItem)
                {
                    oObject.NumAttributes += 1;
                    // Region 5 floats take 4 header bytes and 4 value bytes.
                    if (oAttribute.Type.TypeInfo.N2NativeRegion == 5)      // float
                        oObject.AttributesSize += 8;
                    else
                        oObject.AttributesSize += 4 + oAttribute.Type.Length;

                    oObject.VariableItems.Add(oAttribute);
                }
                else
                {
                    oObject.FixCDBLen += oAttribute.FWInfo.Size;
                    oObject.FixedItems.Add(oAttribute);
                }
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
            // Every FixedItems offset plus its size must fit within 5 bytes, or CopyTo throws.
            byte[] deviceDescriptor = new byte[5];

            foreach (IObjectItem oItem in objInfo.FixedItems)
            {
                if (oItem.ItemCategory == eItemCategory.Attribute)
                    Converter.ValueToRaw((IAttribute)oItem, true).CopyTo(oItem.FWInfo.Raw, 0);

                oItem.FWInfo.Raw.CopyTo(deviceDescriptor, oItem.FWInfo.Offset);
            }

            return deviceDescriptor;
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
            int nPosBitsSize;
            int nOutBitsSize = (objInfo.NumOutputs + 7) / 8;
            int nAreaRdSize = 0;                            // Here N2 is computed
            int nConnInputs = 0;

            int nInSizeArea1 = 0, nOutSizeArea1 = 0;

            foreach (IInput oInput in appObj.Inputs)
            {
                // The filter must match BuildItem, connected N2 inputs only, so the read area
                // agrees with NumInputs.
                if ((oInput is IN2ObjectItem) && (oInput.IsConnected))
                {
                    IN2ObjectItem oN2Item = (IN2ObjectItem)oInput;
                    nAreaRdSize += this.GetSizeArea1(GetN2ItemSizeID(oN2Item));
                    nConnInputs += 1;
                }
            }

            nOutSizeArea1 = 0;
            nInSizeArea1 = 0;
            for (int i = 0; i < objInfo.NumOutputs; i++)
            {
                // Walks only the first NumOutputs outputs, the same prefix BuildItem emitted.
                // Every one of them must be an IN2ObjectItem.
                IOutput oOutput = (IOutput)appObj.Outputs[i];
                IN2ObjectItem oN2Item = (IN2ObjectItem)oOutput;
                nOutSizeArea1 += this.GetSizeArea1(GetN2ItemSizeID(oN2Item));
                nInSizeArea1  += this.GetSizeArea1(GetN2ItemSizeID(oN2Item));
            }

            nPosBitsSize = (nConnInputs + 7) / 8;            // one bit/point (round to a byte boundary)

            // Variable DDB length is computed from the end of the header to and of application data

            // Header size uses "int" data type here to preserve next addition precision
            nVarHdrSize = DDB_HEAD_FIX + (objInfo.NumOutputs * 2) + nOutSizeArea1;
            // Variable DDB data size also always has an even number of bytes
            if ((nVarHdrSize % 2) != 0) nVarHdrSize++;

            int nDDBLen = nVarHdrSize + appObj.FwDimension.ShDB + DDB_HEAD_FIX + nPosBitsSize + nOutBitsSize + nAreaRdSize + nInSizeArea1;

            // Variable DDB data size also always has an even number of bytes
            if ((nDDBLen % 2) != 0) nDDBLen++;

            return (short)nDDBLen;
		}

        /// <summary>
        /// Get the N2 polling mode override bit value
        /// </summary>
        /// <param name="oN2ObjectItem">N2 Object Item</param>
        /// <returns>true if N2override bit value is 1, false otherwise</returns>
        protected override bool GetOverrideBitValue(IN2ObjectItem oN2ObjectItem)
        {
            // The room sensor sets the override bit on Override, where the gateway uses
            // ReadOverride.
            return (oN2ObjectItem.ProtocolCommand == eN2ProtocolCommand.Override);
        }
        #endregion
    }
}
