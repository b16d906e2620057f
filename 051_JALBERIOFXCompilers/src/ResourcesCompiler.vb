' Builds the hardware-resources configuration area, with ID 75, from a list of hardware resources
' as four tables added in order. These are a 2-byte header with the resource count, a 4-byte
' descriptor per resource, a 2-byte offset per resource into the configuration data, and the
' packed configuration data itself. Descriptor offsets are counted from the start of the area, so
' each points at that resource's entry in the offset table. Those entries in turn give where each
' resource's block starts in the data table. The offset and data tables must agree on block sizes:
' 50 bytes for a cellular modem and 2 for an RS232 port.
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Resources
Imports JALBERIO.FX

Namespace JALBERIO.FX.Compilers

    Public Class ResourcesCompiler

        Private Const FX06_HW_RESOURCES_AREA_ID As Integer = 75
        Private Const HW_RESOURCES_AREA_DESCRIPTION As String = "HW Resources Configuration"
        Private Const DIM_HW_RES_CONFIG_HEADER As Integer = 2
        Private Const DIM_HW_RES_DESCRIPTOR As Integer = 4
        Private Const DIM_HW_RES_OFFSET_TO_SUB_AREA As Integer = 2
        Private Const DIM_HW_RES_OFFSET_TO_DATA_STRUCT As Integer = 2

        Private Const DIM_HW_MODEM_CONFIGURATION = 2
        Private Const DIM_HW_MODEM_PIN = 8
        Private Const DIM_HW_MODEM_PUK = 8
        Private Const DIM_HW_MODEM_INIT_STRING = 32
        Private Const DIM_HW_MODEM_DATA_STRUCT = 50

        Private Const DIM_HW_RS232_CONFIG_PARAM = 2

        Public Shared Function CompileResources(ByVal hwResources As JALBERIO.FX.Devices.HWResources) As JALBERIO.FX.HWResourcesArea
            Dim hwResourcesArea As JALBERIO.FX.HWResourcesArea
            Dim header As Byte() = {0, 0}
            Dim cdbTable As JALBERIO.FX.CDBTable

            hwResourcesArea = New JALBERIO.FX.HWResourcesArea(FX06_HW_RESOURCES_AREA_ID, HW_RESOURCES_AREA_DESCRIPTION)

            ' The count is stored in one byte, so it must stay below 256, and the second header
            ' byte stays zero.
            header(0) = hwResources.Count
            cdbTable = New JALBERIO.FX.CDBResTable(header, -1, "", eCDBHWResourcesTable.ResourcesHeader)
            hwResourcesArea.AddTable(cdbTable)

            hwResourcesArea.AddTable(pCompileResourcesDescriptors(hwResources))

            hwResourcesArea.AddTable(pCompileFieldsDescription(hwResources))

            hwResourcesArea.AddTable(pCompileResVariableConfig(hwResources))

            Return hwResourcesArea
        End Function

        Private Shared Function pCompileResourcesDescriptors(ByVal hwResources As JALBERIO.FX.Devices.HWResources) As JALBERIO.FX.CDBTable
            ' Counting starts past the header and this descriptor table, so the first offset
            ' points just after them; 3 resources give offsets 14, 16 and 18, one per 2-byte entry
            ' of the next table.
            Dim resDescriptorSize As Integer = DIM_HW_RES_CONFIG_HEADER + DIM_HW_RES_DESCRIPTOR * hwResources.Count
            Dim resDescriptor(3) As Byte
            Dim cdbResDesc As Byte()
            Dim offsetToSubArea(1) As Byte
            Dim cdbTable As JALBERIO.FX.CDBTable
            Dim index As Integer

            ReDim cdbResDesc(DIM_HW_RES_DESCRIPTOR * hwResources.Count - 1)
            Dim hwRes As JALBERIO.FX.Devices.HwResource

            For Each hwRes In hwResources
                ' Byte 1 of the reused descriptor is never written and stays zero, while bytes 2-3
                ' take the offset. Convert.ToUInt16 throws if that offset passes 65535.
                resDescriptor(0) = hwRes.ExportID
                offsetToSubArea = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(resDescriptorSize)))
                offsetToSubArea.CopyTo(resDescriptor, 2)
                resDescriptorSize += DIM_HW_RES_OFFSET_TO_SUB_AREA
                resDescriptor.CopyTo(cdbResDesc, index)
                index += DIM_HW_RES_DESCRIPTOR
            Next

            cdbTable = New JALBERIO.FX.CDBResTable(cdbResDesc, -1, "", eCDBHWResourcesTable.ResourcesDescriptors)
            Return cdbTable
        End Function

        Private Shared Function pCompileFieldsDescription(ByVal hwResources As JALBERIO.FX.Devices.HWResources) As JALBERIO.FX.CDBTable
            Dim cdbTable As JALBERIO.FX.CDBTable
            Dim cdbFieldDescription As Byte()
            Dim offset(1) As Byte, index, size As Integer

            ReDim cdbFieldDescription(DIM_HW_RES_OFFSET_TO_DATA_STRUCT * hwResources.Count - 1)
            For Each hwRes As JALBERIO.FX.Devices.HwResource In hwResources
                ' Each entry holds the running start of the resource's block in the configuration
                ' data. Modem, RS232 and modem give 0, 50 and 52.
                offset = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(size)))
                offset.CopyTo(cdbFieldDescription, index)
                ' Block size is chosen here by the Type field, while pCompileResVariableConfig
                ' chooses by runtime class, so the two must match for the offsets to line up.
                ' Other types add no data.
                If hwRes.Type = eResourceType.RS232 Then
                    size += DIM_HW_RS232_CONFIG_PARAM
                ElseIf hwRes.Type = eResourceType.Modem_Cell Then
                    size += DIM_HW_MODEM_DATA_STRUCT
                End If
                index += DIM_HW_RES_OFFSET_TO_DATA_STRUCT
            Next

            cdbTable = New JALBERIO.FX.CDBResTable(cdbFieldDescription, -1, "", eCDBHWResourcesTable.ResourcesDescriptors)
            Return cdbTable
        End Function

        Private Shared Function pCompileResVariableConfig(ByVal hwResources As JALBERIO.FX.Devices.HWResources) As JALBERIO.FX.CDBTable
            Dim rawData As Byte() = Nothing
            Dim rawResListRaw(DIM_HW_MODEM_DATA_STRUCT - 1) As Byte
            Dim configModem(1) As Byte
            Dim codeInitString(32) As Byte
            'code Pin (max 8 digit)
            Dim pinCode(8) As Byte

            ' Starting at -1 lets ReDim Preserve take currentOffset plus the block size as the new
            ' upper bound. idxOffsetList is the matching write index, always one above it.
            Dim currentOffset As Integer = -1
            Dim dataRaw(1) As Byte
            Dim dial, bod, ab, ring, retries As Byte
            Dim init As String
            Dim baudRate, flwCtr, stpBit, dtBit, parity As Byte
            Dim idxOffsetList As Integer

            For Each hwRes As JALBERIO.FX.Devices.HwResource In hwResources
                If TypeOf hwRes Is JALBERIO.FX.Devices.ModemResource Then

                    ReDim Preserve rawData(currentOffset + DIM_HW_MODEM_DATA_STRUCT)
                    ' Compila campi di configurazione
                    dial = CType(hwRes, JALBERIO.FX.Devices.ModemResource).Dial.GetValue(Of Byte)()
                    bod = CType(hwRes, JALBERIO.FX.Devices.ModemResource).BoudRate.GetValue(Of Byte)()
                    ab = CType(hwRes, JALBERIO.FX.Devices.ModemResource).AutoBaud.GetValue(Of Byte)()
                    ring = CType(hwRes, JALBERIO.FX.Devices.ModemResource).RingNumbers.GetValue(Of Byte)()
                    retries = CType(hwRes, JALBERIO.FX.Devices.ModemResource).NumberOfRetries.GetValue(Of Byte)()

                    ' Byte 0 packs dial in bit 7, baud in bits 4-6, autobaud in bit 3 and ring
                    ' count in bits 0-2. Nothing masks the values, so each must fit its slot; dial
                    ' 1, baud 3, autobaud 1 and ring 2 give &HBA.
                    configModem(0) = (dial << 7) Or (bod << 4) Or (ab << 3) Or ring
                    ' The retry count fills the top three bits of byte 1.
                    configModem(1) = (retries << 5)
                    configModem.CopyTo(rawResListRaw, 0)

                    ' compila init string
                    init = CType(hwRes, JALBERIO.FX.Devices.ModemResource).InitString.Value.ToString
                    ' These buffers are reused across modems, so they are cleared first and
                    ' shorter strings end up zero-padded. A converted string longer than its
                    ' buffer makes CopyTo throw.
                    Array.Clear(codeInitString, 0, codeInitString.Length)
                    ExportManager.StringToByte(init).CopyTo(codeInitString, 0)
                    ' Within the 50-byte block the init string lands at offset 2 and the PIN at
                    ' offset 34. Bytes 43 to 49 are never written and stay zero.
                    codeInitString.CopyTo(rawResListRaw, 2)

                    ' compila Pin
                    Array.Clear(pinCode, 0, pinCode.Length)
                    ExportManager.StringToByte(CType(hwRes, JALBERIO.FX.Devices.ModemResource).CardPin.Value.ToString).CopyTo(pinCode, 0)
                    pinCode.CopyTo(rawResListRaw, 34)
                    ' copia rawData da rawResListRaw
                    rawResListRaw.CopyTo(rawData, idxOffsetList)
                    currentOffset += DIM_HW_MODEM_DATA_STRUCT
                    idxOffsetList += DIM_HW_MODEM_DATA_STRUCT
                ElseIf TypeOf hwRes Is JALBERIO.FX.Devices.RS232Resource Then

                    ReDim Preserve rawData(currentOffset + DIM_HW_RS232_CONFIG_PARAM)

                    bod = CType(hwRes, JALBERIO.FX.Devices.RS232Resource).BaudRate.GetValue(Of Byte)()
                    ' The ToSingle results are narrowed to Byte by implicit conversion.
                    flwCtr = CType(hwRes, JALBERIO.FX.Devices.RS232Resource).FlowControl.Value.ToSingle
                    stpBit = CType(hwRes, JALBERIO.FX.Devices.RS232Resource).StopBits.Value.ToSingle
                    dtBit = CType(hwRes, JALBERIO.FX.Devices.RS232Resource).DataBits.Value.ToSingle
                    parity = CType(hwRes, JALBERIO.FX.Devices.RS232Resource).Parity.Value.ToSingle

                    dataRaw(0) = bod
                    ' Byte 1 packs flow control in bits 5-7, stop bits in bits 3-4, data bits in
                    ' bit 2 and parity in bits 0-1. Values 1, 1, 1 and 2 give &H2E.
                    dataRaw(1) = (flwCtr << 5) Or (stpBit << 3) Or (dtBit << 2) Or parity

                    ' copia rawData da rawResListRaw
                    dataRaw.CopyTo(rawData, idxOffsetList)

                    currentOffset += DIM_HW_RS232_CONFIG_PARAM
                    idxOffsetList += DIM_HW_RS232_CONFIG_PARAM
                End If
            Next

            ' If no resource is a modem or an RS232 port, rawData is still Nothing here.
            Dim cdbTable As JALBERIO.FX.CDBTable = New JALBERIO.FX.CDBResTable(rawData, -1, "", eCDBHWResourcesTable.ResourcesCFG)
            Return cdbTable
        End Function

    End Class

End Namespace
