' Template for compiling N2 Open objects into one byte image. CompileObject calls BuildItem first,
' then CalculateDDBSize, CompileDeviceInfo, and GetOverrideBitValue for each item. It lays out a
' 7-byte header, a 14-byte device descriptor at byte 7, the subclass's device info at byte 21, and
' then one encoded record per variable item. Item sizes come from two XML tables, N2Open.xml and
' GatewayInfo.xml. Each is loaded on first use through GetXmlStream and kept in a field for later
' lookups. ExportObject returns the same image as a hex string.
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Objects.Iom
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Objects.Gateway
Imports System.Xml
Imports System.IO


Namespace JALBERIO.FX.Compilers
    Public MustInherit Class N2ObjectCompiler : Inherits ObjectCompiler

        'Constants for Object DB dimension
        Protected Const DIM_SNSR_GNRL_CONF_SIZE As Integer = 14 'N2 Open protocol, device type (255)-not applicable (255), offset start input (2 bytes), 
        'offset Output (2 bytes), offset Attribute (2 bytes)
        Protected Const DIM_DEV_SIZE As Integer = 5
        Protected Const DEVICES_INFO As Integer = 6
        Protected Const DDB_HEAD_FIX As Integer = 6
        Protected Const DIM_SNSR_INP_SIZE As Integer = 8 '4 bytes header, 4 byte value
        Protected Const DIM_SNSR_OUT_SIZE As Integer = 5 '4 bytes header, 1 byte value
        Protected Const DIM_SNSR_ATT_HEADER_SIZE As Integer = 4


        Protected Const N2_OPEN_PROTOCOL As Byte = 1
        Protected Const N2_ATTRIBUTE_VALUE As Byte = 2

        'Constants for IOM Item
        Protected Const DIM_HEADER_SIZE As Integer = 7

        ''' <summary>
        ''' The fixed list holds values a subclass needs later; the gateway keeps its address at
        ''' index 0. The variable list holds inputs, outputs and attributes in the order their
        ''' records are written.
        ''' </summary>
        Protected m_arrFixObjItem As ArrayList = New ArrayList()
        Protected m_arrVarObjItem As ArrayList = New ArrayList()
        Protected m_nFixCDBLen As Integer
        Protected m_nNumInps As Integer
        Protected m_nNumOuts As Integer
        Protected m_nNumAtts As Integer
        Protected m_nAttribsSize As Integer


        Protected m_nConnectedDevice As Byte

        ''' <summary>
        ''' Each document stays Nothing until its first lookup, then is reused for every later call.
        ''' </summary>
        Protected m_oXmlDocN2Open As XmlDocument
        Protected m_oXmlDocGatewayInfo As XmlDocument


        ''' <summary>
        ''' Hooks the subclass supplies. BuildItem must fill the counters and lists that the other
        ''' three hooks and CompileObject rely on.
        ''' </summary>
        Protected MustOverride Sub BuildItem(ByVal appObj As FX.Objects.AppObject)
        Protected MustOverride Function CompileDeviceInfo() As Byte()
        Protected MustOverride Function CalculateDDBSize(ByVal appObj As FX.Objects.AppObject) As Integer
        Protected MustOverride Function GetOverrideBitValue(ByVal oN2ObjectItem As IN2ObjectItem) As Boolean

        Public Overrides Function CompileObject(ByVal appObj As FX.Objects.AppObject) As Byte()

            Dim arrObjectFWHead As Byte()
            Dim arrShDB As Byte()
            Dim arrDDB As Byte()
            Dim nOffset As Integer
            Dim arrCDB As Byte()
            Dim arrDevConfig As Byte()
            Dim arrItem As Byte()
            Dim nDDBSize As Integer = 0

            ' BuildItem must run first because the CDB length below is built from its counters. It
            ' is 21 fixed bytes, plus the fixed device length, plus 8 per input, plus 5 per
            ' output, plus the attribute bytes. For example, a gateway with 2 inputs and 1 output
            ' gives 21+5+16+5 = 47.
            Me.BuildItem(appObj)

            'Compile CDB
            appObj.FWDimension.CDB = 21 + m_nFixCDBLen + m_nNumInps * DIM_SNSR_INP_SIZE +
                                     m_nNumOuts * DIM_SNSR_OUT_SIZE + m_nAttribsSize

            ' The 7-byte header: byte 0 is zero, bytes 1–2 the firmware ID, bytes 3–4 the CDB
            ' length and bytes 5–6 the DDB size. Each field is passed through
            ' ExportManager.SwapBytes before copying.
            Dim arrObjectHead(DIM_HEADER_SIZE - 1) As Byte

            arrObjectHead(nOffset) = 0
            nOffset += 1

            Dim arrID As Byte() = ExportManager.SwapBytes(BitConverter.GetBytes(DirectCast(appObj, FX.Objects.NativeObject).FwID))
            arrID.CopyTo(arrObjectHead, nOffset)
            nOffset += 2


            ' Despite its name, arrShDB carries the CDB length. CShort throws OverflowException if
            ' the length exceeds 32767.
            arrShDB = ExportManager.SwapBytes(BitConverter.GetBytes(CShort(appObj.FWDimension.CDB)))
            arrShDB.CopyTo(arrObjectHead, nOffset)
            nOffset += 2

            'Compile DDB
            nDDBSize = Me.CalculateDDBSize(appObj)
            ' The DDB size is stored back on the object as well as written into the header.
            appObj.FWDimension.DDB = nDDBSize
            arrDDB = ExportManager.SwapBytes(BitConverter.GetBytes(CShort(nDDBSize)))
            arrDDB.CopyTo(arrObjectHead, nOffset)
            nOffset += 2

            'Device Descriptor
            arrDevConfig = New Byte(DIM_SNSR_GNRL_CONF_SIZE - 1) {}
            'Protocol type
            arrDevConfig(0) = N2_OPEN_PROTOCOL
            'Connected device
            arrDevConfig(1) = m_nConnectedDevice
            'Model number (Not Applicable)
            arrDevConfig(2) = 0
            arrDevConfig(3) = 0

            ' Bytes 2–3 (model number) stay zero and byte 4 is 255, meaning not applicable.
            arrDevConfig(4) = 255
            'Number of input
            arrDevConfig(5) = CByte(m_nNumInps)
            'Number of output
            arrDevConfig(6) = CByte(m_nNumOuts)
            'Number of attributes
            arrDevConfig(7) = CByte(m_nNumAtts)

            'Input Offset
            Dim nItemOffset As Integer = 21 + m_nFixCDBLen

            ' Offsets count from the start of the image. For the 47-byte example, inputs start at
            ' 26, outputs at 42 and attributes at 47.
            ExportManager.SwapBytes(BitConverter.GetBytes(CShort(nItemOffset))).CopyTo(arrDevConfig, 8)
            'Output Offset
            nItemOffset += m_nNumInps * DIM_SNSR_INP_SIZE
            ExportManager.SwapBytes(BitConverter.GetBytes(CShort(nItemOffset))).CopyTo(arrDevConfig, 10)
            'Attribute Offset
            nItemOffset += m_nNumOuts * DIM_SNSR_OUT_SIZE
            ExportManager.SwapBytes(BitConverter.GetBytes(CShort(nItemOffset))).CopyTo(arrDevConfig, 12)

            nOffset += DIM_SNSR_GNRL_CONF_SIZE
            ' The image is sized to the CDB length computed above, so the records copied in must
            ' fit exactly within it.
            arrItem = New Byte(appObj.FWDimension.CDB - 1) {}

            'Initialize array of byte to add to the stream
            Dim arrDeviceInfo As Byte() = New Byte(DIM_DEV_SIZE - 1) {}
            ' The returned block replaces the empty array allocated just above. It is copied to
            ' byte 21 at the end.
            arrDeviceInfo = Me.CompileDeviceInfo()

            ' Skips five device-info bytes, so records start at byte 26. The input offset written
            ' in the descriptor agrees with this only while m_nFixCDBLen is 5.
            nOffset = nOffset + 5


            Dim arrItemPay As Byte()
            Dim oItem As FX.Objects.ObjectItem

            ' Records follow the list order BuildItem produced: inputs, then outputs, then
            ' attributes. This matches the offsets written in the descriptor.
            For Each oItem In m_arrVarObjItem

                arrItemPay = pCompileN2Item(oItem)
                arrItemPay.CopyTo(arrItem, nOffset)
                nOffset = nOffset + arrItemPay.Length

            Next

            ' The header, descriptor and device info are written last, into the front bytes the
            ' record loop left free.
            arrObjectHead.CopyTo(arrItem, 0)
            arrDevConfig.CopyTo(arrItem, 7)
            arrDeviceInfo.CopyTo(arrItem, 21)

            Return arrItem

        End Function

        Public Overrides Function ExportObject(ByVal appObj As FX.Objects.AppObject) As String

            Dim strExportObjectString As String

            strExportObjectString = ExportManager.ByteToHex(Me.CompileObject(appObj))

            Return strExportObjectString


        End Function


        ''' <summary>
        ''' Record layout: byte 0 control, byte 1 initializer, byte 2 object number, byte 3
        ''' attribute number, then the value. An input carries its 4 firmware bytes (8 in total). An
        ''' output carries one zero byte (5 in total). An attribute carries a swapped 4-byte Single
        ''' for region 5, otherwise the converter's bytes for its type length.
        ''' </summary>
        Private Function pCompileN2Item(ByVal item As JALBERIO.FX.Objects.ObjectItem) As Byte()

            Dim arrDataItem As Byte() = Nothing
            Dim oControlByte As System.Collections.BitArray = New System.Collections.BitArray(8, False)
            Dim oInitializerByte As System.Collections.BitArray = New System.Collections.BitArray(8, False)
            Dim bytComp As Byte = 0
            Dim nSizeID As Integer
            Dim bytObjNum As Byte
            Dim nRegNum As Integer
            Dim oN2ObjectItem As IN2ObjectItem


            If TypeOf item Is JALBERIO.FX.Objects.Input Then
                ReDim arrDataItem(7)

                ' The input's raw firmware bytes must be no more than 4, the space left after the
                ' header.
                item.FWInfo.Raw.CopyTo(arrDataItem, 4)
            ElseIf TypeOf item Is JALBERIO.FX.Objects.Output Then
                '4 byte for info + 1 byte value
                ReDim arrDataItem(4)

                bytComp = 0

                arrDataItem(4) = bytComp

            ElseIf TypeOf item Is JALBERIO.FX.Objects.Attribute Then
                If item.Type.TypeInfo.N2NativeRegion = 5 Then
                    ReDim arrDataItem(7)
                    ExportManager.SwapBytes(BitConverter.GetBytes(item.Value.ToSingle())).CopyTo(arrDataItem, 4)
                Else
                    ReDim arrDataItem(4 + (item.Type.Length - 1))
                    JALBERIO.Common.Items.Converter.ValueToRaw(item, True).CopyTo(arrDataItem, 4)
                End If

            End If

            oN2ObjectItem = DirectCast(item, JALBERIO.Common.Items.IN2ObjectItem)

            bytObjNum = oN2ObjectItem.ObjNumber
            ' Short.Parse throws on a non-numeric region number. Bits 4–6 of the control byte take
            ' its low three bits, so region 5 (binary 101) sets bits 4 and 6.
            nRegNum = Short.Parse(oN2ObjectItem.RegNumber)

            'Control byte
            oControlByte(4) = nRegNum And &H1
            oControlByte(5) = nRegNum And &H2
            oControlByte(6) = nRegNum And &H4

            ' Bit 3 is the subclass's override flag. Bits 0–2 next take the low three bits of the
            ' item's DataSize ID from N2Open.xml, so an ID of 3 sets bits 0 and 1.
            oControlByte(3) = Me.GetOverrideBitValue(oN2ObjectItem)

            'Controllo delle dimensioni
            nSizeID = GetN2ItemSizeID(oN2ObjectItem)

            'Dimensione area 1
            oControlByte(0) = nSizeID And &H1
            oControlByte(1) = nSizeID And &H2
            oControlByte(2) = nSizeID And &H4

            'Load initialize byte
            Select Case oN2ObjectItem.Mode

                ' ReadOnly and WriteOnly both set only bit 5, ReadWrite sets bit 6, and
                ' ReadWriteOnly sets both. Any other mode leaves the initializer byte zero.
                Case eMode.ReadOnly

                    oInitializerByte(5) = True

                Case eMode.WriteOnly

                    oInitializerByte(5) = True

                Case eMode.ReadWrite

                    oInitializerByte(6) = True

                Case eMode.ReadWriteOnly

                    oInitializerByte(5) = True
                    oInitializerByte(6) = True

            End Select

            arrDataItem(0) = ExportManager.BitsToByte(oControlByte)
            arrDataItem(1) = ExportManager.BitsToByte(oInitializerByte)
            arrDataItem(2) = bytObjNum
            ' AttNumber is parsed as a Byte, so it must be a number from 0 to 255.
            arrDataItem(3) = Byte.Parse(oN2ObjectItem.AttNumber)

            Return arrDataItem

        End Function

        ''' <summary>
        ''' Finds the Region whose ID equals the item's region number, then that region's Attribute
        ''' whose ID equals the attribute number, and returns its DataSize. If either node is
        ''' missing, SelectSingleNode returns Nothing and the next step throws
        ''' NullReferenceException.
        ''' </summary>
        Protected Function GetN2ItemSizeID(ByVal oN2ObjectItem As IN2ObjectItem) As Integer

            Dim oXmlNode As XmlNode
            Dim oXmlN2RegionNode As XmlNode
            Dim strDataSize As String
            Dim oObjectItem As ObjectItem
            Dim strRegNumber As String
            Dim strAttNumber As String

            oObjectItem = DirectCast(oN2ObjectItem, ObjectItem)

            strRegNumber = oN2ObjectItem.RegNumber
            strAttNumber = oN2ObjectItem.AttNumber

            If m_oXmlDocN2Open Is Nothing Then
                m_oXmlDocN2Open = New XmlDocument()
                ' With no resolver, loading the XML resolves no external DTDs or entities.
                m_oXmlDocN2Open.XmlResolver = Nothing
                m_oXmlDocN2Open.LoadXml(GetXmlStream("N2Open.xml"))
            End If

            ' The ID strings are placed into the XPath exactly as given, so they must match the ID
            ' attributes character for character.
            oXmlN2RegionNode = m_oXmlDocN2Open.SelectSingleNode("N2Open/Regions/Region[@ID=""" & strRegNumber & """]")
            oXmlNode = oXmlN2RegionNode.SelectSingleNode("Attributes/Attribute[@ID=""" & strAttNumber & """]")
            strDataSize = oXmlNode.Attributes.GetNamedItem("DataSize").Value.ToString

            Return Int16.Parse(strDataSize)

        End Function

        ''' <summary>
        ''' Maps a size ID from N2Open.xml to its SizeArea1 value in GatewayInfo.xml. An unknown ID
        ''' yields no node and a NullReferenceException.
        ''' </summary>
        Protected Function GetSizeArea1(ByVal nSizeID As Integer) As Integer

            Dim strSizeID As String
            Dim oXmlNode As XmlNode

            If m_oXmlDocGatewayInfo Is Nothing Then
                m_oXmlDocGatewayInfo = New XmlDocument()
                m_oXmlDocGatewayInfo.XmlResolver = Nothing

                m_oXmlDocGatewayInfo.LoadXml(GetXmlStream("GatewayInfo.xml"))

            End If

            strSizeID = nSizeID.ToString.Trim

            oXmlNode = m_oXmlDocGatewayInfo.SelectSingleNode("GatewayInfo/SizeDefs/SizeDef[@ID=""" & strSizeID & """]")

            Return Int16.Parse(oXmlNode.Attributes.GetNamedItem("SizeArea1").Value.ToString)

        End Function


    End Class
End Namespace
