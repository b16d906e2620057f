' Compiles a gateway application object into one byte image. The image is a 7-byte header, a
' 14-byte general configuration block and a 5-byte device selection block, followed by one
' descriptor for each connected input, then each output, then each attribute. CompileObject counts
' the items into the counter fields, and pCalculateDDBSize reads those fields, so CompileObject
' must run first. Item sizes, types and bit numbers come from a device XML chosen by the device
' type given to the constructor. Byte widths for each size ID come from GatewayInfo.xml. Both
' documents are loaded on first use and kept for the instance.
Imports JALBERIO.FX.Objects

Namespace JALBERIO.FX.Compilers
    Public Class Sys91Compiler
        Inherits ObjectCompiler

#Region " Constant definitions "
        ''' <summary>
        ''' DIM_HEADER_SIZE + DIM_SNSR_GNRL_CONF_SIZE + SEL_DEV_SIZE = 7 + 14 + 5 = 26, the fixed
        ''' prefix before the first item and the 26 used in the CDB size and item offsets.
        ''' </summary>
        Private Const DIM_SNSR_GNRL_CONF_SIZE As Integer = 14
        Private Const DIM_HEADER_SIZE As Integer = 7
        Private Const SEL_DEV_SIZE As Integer = 5
        Private Const DEVICES_INFO As Integer = 6
        Private Const DDB_HEADER_SIZE As Integer = 6
        Private Const DDB_OUTREF_SIZE As Integer = 2
        Private Const ShDB_HEADER_SIZE As Integer = 8
        Private Const K_INPUT_DESCRIPTOR_SIZE As Integer = 8
        Private Const K_OUTPUT_DESCRIPTOR_SIZE As Integer = 5
        Private Const K_ATTRIBUTE_DESCRIPTOR_SIZE As Integer = 4

        ''' <summary>
        ''' An unconnected input counts as the address or disable input only when its Name and its
        ''' trimmed CompatibleList text both equal one of these pairs.
        ''' </summary>
        Private Const K_ADDRESS_INPUT_NAME As String = "Address"
        Private Const K_ENABLE_INPUT_NAME As String = "Disable"

        Private Const K_ADDRESS_INPUT_COMPATIBLE_LIST As String = "10175"
        Private Const K_ENABLE_INPUT_COMPATIBLE_LIST As String = "10149"

        Private Const N2_OPEN_PROTOCOL As Byte = 1
        Private Const N2_ATTRIBUTE_VALUE As Byte = 2

#End Region

#Region " Fields "
        ' Fields
        Private m_nNumInps As Integer = 0
        Private m_nNumOuts As Integer = 0
        Private m_nNumAtts As Integer = 0

        ''' <summary>
        ''' Each attribute adds 4 head bytes plus the SizeArea1 of its data size to the CDB size.
        ''' </summary>
        Private m_nAttribsSize As Integer = 0

        ''' <summary>
        ''' Prefix of the device XML file name, read as m_strDevType + "-9100.xml"; it is fixed at
        ''' construction.
        ''' </summary>
        Private m_strDevType As String

        ''' <summary>
        ''' Set by CompileObject to the last unconnected input that matches the address or disable
        ''' pair; Nothing when none matches, which makes the selection block hold zeros for that
        ''' input.
        ''' </summary>
        Private m_oInputAddress As JALBERIO.FX.Objects.Items.Input
        Private m_oInputEnable As JALBERIO.FX.Objects.Items.Input


        ''' <summary>
        ''' Loaded on the first lookup and reused for every later item and call on this instance.
        ''' </summary>
        Private m_oXmlDocSys91 As Xml.XmlDocument
        Private m_oXmlDocGatewayInfo As Xml.XmlDocument

#End Region


#Region "Constructors"
        Public Sub New(ByVal strDevType As String)

            m_strDevType = strDevType
        End Sub
#End Region

#Region "Object compiler"

        ''' <summary>
        ''' Items are written first from offset 26, and the fixed blocks are then copied over the
        ''' start of the buffer. The regions do not overlap because items begin after the 26-byte
        ''' prefix.
        ''' </summary>
        Public Overrides Function CompileObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As Byte()
            Dim nOffset As Integer

            Dim oItems As New ArrayList

            Dim yHeader() As Byte

            Dim yVersion() As Byte

            Dim yCDBSize() As Byte

            Dim nDDBSize As Integer
            Dim yDDBSize() As Byte

            Dim yDDBHeader() As Byte

            Dim nItemOffset As Integer

            ' The fields survive between calls, and pCalculateDDBSize reads the counters, so they
            ' are cleared here for each compile.
            m_nNumInps = 0
            m_nNumOuts = 0
            m_nNumAtts = 0
            m_nAttribsSize = 0
            m_oInputAddress = Nothing
            m_oInputEnable = Nothing


            For Each oInp As JALBERIO.FX.Objects.Items.Input In appObj.Inputs
                ' DirectCast throws InvalidCastException if an input is not a GatewayInput. Only
                ' inputs that are connected and have a non-empty Reference get a descriptor; the
                ' others are only checked as address or disable candidates.
                Dim oGtwInput As JALBERIO.FX.Objects.Gateway.GatewayInput = DirectCast(oInp, JALBERIO.FX.Objects.Gateway.GatewayInput)
                If (oGtwInput.IsConnected) And (oGtwInput.Reference <> "") Then
                    m_nNumInps += 1
                    oItems.Add(oInp)
                Else
                    ' The address module and the disable input are NOT masked and enabled, so to send the nro to the controller
                    ' they must be treatec approaching them as non connected items
                    If (oGtwInput.Name = K_ADDRESS_INPUT_NAME And oGtwInput.CompatibleList.ToString.Trim = K_ADDRESS_INPUT_COMPATIBLE_LIST) Then
                        m_oInputAddress = oGtwInput
                    End If
                    If (oGtwInput.Name = K_ENABLE_INPUT_NAME And oGtwInput.CompatibleList.ToString.Trim = K_ENABLE_INPUT_COMPATIBLE_LIST) Then
                        m_oInputEnable = oGtwInput
                    End If
                End If
            Next


            For Each oOut As JALBERIO.FX.Objects.Items.Output In appObj.Outputs
                m_nNumOuts += 1
                oItems.Add(oOut)
            Next

            ' Each attribute is counted as 4 head bytes plus the SizeArea1 of its DataSize ID, the
            ' same length pCompileSys91Item allocates for it, so the buffer sized from the CDB
            ' fits the items exactly.
            For Each oAtt As JALBERIO.FX.Objects.Items.Attribute In appObj.Attributes
                m_nNumAtts += 1
                oItems.Add(oAtt)
                m_nAttribsSize += 4 + pGetSizeArea1(pGetSys91ItemSizeID(DirectCast(oAtt, JALBERIO.Common.Items.IN2ObjectItem)))
            Next

            ' Calculate CDB Size.
            ' Same as ASCII md44, adding the Sensor General Config size: 14 bytes
            appObj.FWDimension.CDB = 26 + (m_nNumInps * 8) + (m_nNumOuts * 5) + m_nAttribsSize

            ' Creating CDB Header
            ' Version = 00 (2 bytes)
            ' FwID = ???? (2 bytes)
            ' CDB Size = (2 bytes)
            ' DDB Size = 1F (2 bytes)
            ReDim yHeader(DIM_HEADER_SIZE - 1)
            ' Header layout as built here: byte 0 is zero, bytes 1-2 the firmware ID, bytes 3-4
            ' the CDB size, bytes 5-6 the DDB size; nOffset ends at 7.
            yHeader(nOffset) = 0
            nOffset += 1

            ' Each 16-bit value in this method passes through ExportManager.SwapBytes before it is
            ' copied.
            yVersion = ExportManager.SwapBytes(BitConverter.GetBytes(DirectCast(appObj, JALBERIO.FX.Objects.NativeObject).FwID))
            yVersion.CopyTo(yHeader, nOffset)
            nOffset += 2

            ' CShort throws OverflowException above 32767. Example: 2 inputs, 1 output and one
            ' attribute with a SizeArea1 of 2 give 26 + 16 + 5 + 6 = 53.
            yCDBSize = ExportManager.SwapBytes(BitConverter.GetBytes(CShort(appObj.FWDimension.CDB)))
            yCDBSize.CopyTo(yHeader, nOffset)
            nOffset += 2

            ' The DDB size depends on the counters filled above and on appObj.FWDimension.ShDB. It
            ' is stored back on appObj as well as written into the header.
            nDDBSize = pCalculateDDBSize(appObj)
            appObj.FWDimension.DDB = nDDBSize

            yDDBSize = ExportManager.SwapBytes(BitConverter.GetBytes(CShort(nDDBSize)))
            yDDBSize.CopyTo(yHeader, nOffset)
            nOffset += 2

            '************************
            ' Building DDB Sensor General Config
            '************************

            ReDim yDDBHeader(DIM_SNSR_GNRL_CONF_SIZE - 1)
            ' Fix blocks (0,1,2,3,FF)
            yDDBHeader(0) = 0
            yDDBHeader(1) = N2_OPEN_PROTOCOL
            yDDBHeader(2) = 0
            yDDBHeader(3) = 0
            yDDBHeader(4) = 255

            ' Nro of Inputs, Outputs and Attributes
            yDDBHeader(5) = CByte(m_nNumInps)
            ' CByte here and on the neighbouring lines throws OverflowException when a count
            ' exceeds 255.
            yDDBHeader(6) = CByte(m_nNumOuts)
            yDDBHeader(7) = CByte(m_nNumAtts)

            ' Offset to Inputs, Outputs and Attributes sending the offset in ITEMS!
            nItemOffset = 26

            ' Bytes 8-9, 10-11 and 12-13 hold where the inputs, outputs and attributes start.
            ' Example: 3 inputs and 2 outputs give 26, 26 + 24 = 50 and 50 + 10 = 60. These values
            ' match only because oItems receives inputs, outputs and attributes in that order.
            ExportManager.SwapBytes(BitConverter.GetBytes(CShort(nItemOffset))).CopyTo(yDDBHeader, 8)
            nItemOffset += m_nNumInps * 8

            ExportManager.SwapBytes(BitConverter.GetBytes(CShort(nItemOffset))).CopyTo(yDDBHeader, 10)
            nItemOffset += m_nNumOuts * 5

            ExportManager.SwapBytes(BitConverter.GetBytes(CShort(nItemOffset))).CopyTo(yDDBHeader, 12)

            ' Adjust offset
            nOffset += DIM_SNSR_GNRL_CONF_SIZE

            ' Selection block: bytes 0-1 come from the address input's FWInfo.Raw, byte 2 is the
            ' gateway device's address, and bytes 3-4 come from the disable input; a missing input
            ' leaves its pair at zero.
            Dim ySelDev() As Byte
            ReDim ySelDev(SEL_DEV_SIZE - 1)


            If (m_oInputAddress Is Nothing) Then
                ySelDev(0) = 0
                ySelDev(1) = 0
            Else
                ySelDev(0) = m_oInputAddress.FWInfo.Raw(0)
                ySelDev(1) = m_oInputAddress.FWInfo.Raw(1)
            End If
            If (m_oInputEnable Is Nothing) Then
                ySelDev(3) = 0
                ySelDev(4) = 0
            Else
                ySelDev(3) = m_oInputEnable.FWInfo.Raw(0)
                ySelDev(4) = m_oInputEnable.FWInfo.Raw(1)
            End If

            ' Throws InvalidCastException unless appObj is a GatewayObject whose GatewayDevice
            ' implements ILocalBusDevice; CByte throws OverflowException for an address above 255.
            ySelDev(2) = CByte(DirectCast(DirectCast(appObj, JALBERIO.FX.Objects.Gateway.GatewayObject).GatewayDevice, JALBERIO.Common.Devices.ILocalBusDevice).Address)

            ' nOffset reaches 26 here, the first item position, matching the first offset written
            ' at byte 8.
            nOffset += SEL_DEV_SIZE

            '********************
            Dim yCDBObj() As Byte
            Dim yBuff() As Byte


            ' Sized from the CDB value computed above. If an item's bytes ran past this length,
            ' CopyTo would throw ArgumentException.
            ReDim yCDBObj(appObj.FWDimension.CDB - 1)
            ' Inputs, Outputs and Attributes
            For Each oItem As JALBERIO.FX.Objects.Items.ObjectItem In oItems
                yBuff = pCompileSys91Item(oItem)
                yBuff.CopyTo(yCDBObj, nOffset)
                nOffset += yBuff.Length
            Next

            ' Written after the items, at 7 + 14 = 21, followed by the header at 0 and the
            ' configuration block at 7.
            ySelDev.CopyTo(yCDBObj, DIM_HEADER_SIZE + DIM_SNSR_GNRL_CONF_SIZE)

            yHeader.CopyTo(yCDBObj, 0)
            yDDBHeader.CopyTo(yCDBObj, DIM_HEADER_SIZE)


            Return yCDBObj
        End Function

        ''' <summary>
        ''' Second head byte. Bit 7 is the output's IsUIWritable flag and is false for inputs and
        ''' attributes; bits 5 and 6 encode Mode. Example: a writable output in mode AM sets bits 5,
        ''' 6 and 7. NS sets the same bit as A, and any other mode leaves bits 5 and 6 clear.
        ''' </summary>
        Private Function pCalculateByte1(ByVal oAppObjItem As JALBERIO.FX.Objects.Items.ObjectItem) As Byte
            Dim yBits As New Collections.BitArray(8, False)
            Dim oN2Item As JALBERIO.Common.Items.IN2ObjectItem = DirectCast(oAppObjItem, JALBERIO.Common.Items.IN2ObjectItem)

            If TypeOf oAppObjItem Is JALBERIO.FX.Objects.Items.Output Then
                Dim oOut As JALBERIO.FX.Objects.Items.Output = DirectCast(oAppObjItem, JALBERIO.FX.Objects.Items.Output)
                yBits(7) = oOut.IsUIWritable
            Else
                yBits(7) = False
            End If

            Select Case oN2Item.Mode
                Case JALBERIO.Common.Items.eMode.A
                    yBits(5) = True
                Case JALBERIO.Common.Items.eMode.M
                    yBits(6) = True
                Case JALBERIO.Common.Items.eMode.AM
                    yBits(5) = True
                    yBits(6) = True
                Case JALBERIO.Common.Items.eMode.NS
                    yBits(5) = True
            End Select

            Return ExportManager.BitsToByte(yBits)

        End Function

        ''' <summary>
        ''' First head byte. Bits 0-2 hold the low three bits of the item's DataSize ID, bit 3 is
        ''' set for ActualValue commands, and bits 4-6 come from bMode. Example: a "W" attribute has
        ''' bMode 3, so with size ID 5 it sets bits 0, 2, 4 and 5.
        ''' </summary>
        Private Function pCalculateByte0(ByVal oAppObjItem As JALBERIO.FX.Objects.Items.ObjectItem) As Byte
            Dim yBits As New Collections.BitArray(8, False)
            Dim oN2Item As JALBERIO.Common.Items.IN2ObjectItem = DirectCast(oAppObjItem, JALBERIO.Common.Items.IN2ObjectItem)

            ' the the size of the signal to compile the Data Byte
            Dim nSizeID As Integer = pGetSys91ItemSizeID(oN2Item)

            'Adding "Data Type" byte info
            yBits(7) = False

            'LAS FUNCIONES DE BITS i MCH DEPENDEN DEL PROTOCOLO??

            Dim bMode As Integer
            ' ItemType is compared in upper case. R gives 1, W or DW give 3 on a GatewayAttribute
            ' and 2 otherwise; any other value leaves bMode 0 and bits 4-6 clear, and the assert
            ' reports it only in debug builds.
            Select Case pGetSys91ItemType(oN2Item).ToUpper
                Case "R"
                    bMode = 1
                Case "W", "DW"
                    If TypeOf oAppObjItem Is JALBERIO.FX.Objects.Gateway.GatewayAttribute Then
                        bMode = 3
                    Else
                        bMode = 2
                    End If
            End Select
            Debug.Assert(bMode > 0, "ItemType must be ""R"", ""W"" or ""DW""")

            'Display Info ( WRITABLE ,READABLE, ALARM)
            'WRITABLE
            yBits(4) = (bMode And 1) > 0
            'READABLE
            yBits(5) = (bMode And 2) > 0
            'ALARM
            yBits(6) = (bMode And 4) > 0

            'Display direct
            'Giving actual value from N2. 
            If oN2Item.ProtocolCommand = JALBERIO.Common.Items.eProtocolCommand.ActualValue Then
                yBits(3) = True
            End If

            ' A size ID above 7 keeps only its low three bits here.
            yBits(0) = (nSizeID And 1) > 0
            yBits(1) = (nSizeID And 2) > 0
            yBits(2) = (nSizeID And 4) > 0


            Return ExportManager.BitsToByte(yBits)

        End Function


        ''' <summary>
        ''' Builds one descriptor. Bytes 0-1 are the two head bytes, bytes 2-3 the combined object
        ''' and attribute number, and the rest depends on the item kind. Inputs take 8 bytes,
        ''' outputs 5, and attributes 4 + SizeArea1, the same lengths CompileObject uses for the CDB
        ''' size and offsets.
        ''' </summary>
        Private Function pCompileSys91Item(ByVal oAppObjItem As JALBERIO.FX.Objects.Items.ObjectItem) As Byte()

            Dim yItemBytes() As Byte = Nothing

            Dim yAddr() As Byte
            ReDim yAddr(1)

            '*** Item Head
            '*** Item Head - BYTE 0
            '*** Item Head -- M/R/W/DW + UNIPOLAR/BIPOLAR + SIZE + BIT/DISCRETE/PULSE FORMAT
            Dim nResID As Short

            Dim oN2Item As JALBERIO.Common.Items.IN2ObjectItem = DirectCast(oAppObjItem, JALBERIO.Common.Items.IN2ObjectItem)

            ' An item that is none of the three kinds leaves yItemBytes Nothing, and the writes
            ' below then throw NullReferenceException.
            If TypeOf (oAppObjItem) Is JALBERIO.FX.Objects.Items.Input Then
                '*** DATA
                'Convert to BYTE ARRAY. 
                ReDim yItemBytes(7)
                oAppObjItem.FWInfo.Raw.CopyTo(yItemBytes, 4)
                ' Addng Bit Set to the "discrete" value in a Stand Alone Output module in SPEXTR455
                If pGetSys91BitSet(oN2Item) <> -1 Then
                    yItemBytes(7) = Convert.ToByte(pGetSys91BitSet(oN2Item))
                End If
            ElseIf TypeOf (oAppObjItem) Is JALBERIO.FX.Objects.Items.Output Then
                '*** DATA
                'Convert to BYTE ARRAY. 
                ReDim yItemBytes(4)

                ' Outputs carry no raw data, so byte 4 is either the BitNumber or stays 0.
                If pGetSys91BitSet(oN2Item) <> -1 Then
                    yItemBytes(4) = Convert.ToByte(pGetSys91BitSet(oN2Item))
                End If
            ElseIf TypeOf (oAppObjItem) Is JALBERIO.FX.Objects.Items.Attribute Then
                Dim nDataSize As Integer = pGetSys91ItemSizeID(oN2Item)

                Dim nLength As Integer = pGetSizeArea1(nDataSize)
                ReDim yItemBytes(3 + nLength)


                ' The converted value must fit in SizeArea1 bytes after the 4 head bytes,
                ' otherwise CopyTo throws ArgumentException.
                JALBERIO.Common.Items.Converter.ValueToRaw(CType(oAppObjItem, JALBERIO.Common.Items.IItem), True).CopyTo(yItemBytes, 4)

            End If


            ' Calculate configuration bytes 0 and 1
            yItemBytes(0) = pCalculateByte0(oAppObjItem)
            yItemBytes(1) = pCalculateByte1(oAppObjItem)

            '*** Item Head -- BYTE 0 & 1
            'BYTE 0 y 1 ( Attribute number + Object number)

            nResID = CShort(Short.Parse(oN2Item.ObjNumber, System.Globalization.NumberStyles.AllowHexSpecifier) + Short.Parse(oN2Item.AttNumber, System.Globalization.NumberStyles.AllowHexSpecifier))

            ' ObjNumber and AttNumber were parsed as hex and added. For example "10" and "2" give
            ' 16 + 2 = 18; a sum above 32767 throws OverflowException. The swapped result fills
            ' bytes 2-3.
            yAddr = ExportManager.SwapBytes(BitConverter.GetBytes(nResID))
            yAddr.CopyTo(yItemBytes, 2)

            Return yItemBytes
        End Function


        ''' <summary>
        ''' The DataSize ID from the item's XML entry, used for both SizeArea lookups and for the
        ''' low bits of head byte 0; a missing attribute throws NullReferenceException.
        ''' </summary>
        Private Function pGetSys91ItemSizeID(ByVal oGatewayItem As JALBERIO.Common.Items.IN2ObjectItem) As Integer
            Dim oXmlNodeSys91Attribute As Xml.XmlNode = pGetXmlNodeSys91Attribute(oGatewayItem)
            Dim strDataSize As String = oXmlNodeSys91Attribute.Attributes.GetNamedItem("DataSize").Value.ToString
            Return Short.Parse(strDataSize)
        End Function

        Private Function pGetSys91ItemType(ByVal oGatewayItem As JALBERIO.Common.Items.IN2ObjectItem) As String
            Dim oXmlNodeSys91Attribute As Xml.XmlNode = pGetXmlNodeSys91Attribute(oGatewayItem)
            Return oXmlNodeSys91Attribute.Attributes.GetNamedItem("ItemType").Value.ToString
        End Function

        ''' <summary>
        ''' Returns -1 when the XML entry has no BitNumber attribute, which both callers treat as no
        ''' byte to write.
        ''' </summary>
        Private Function pGetSys91BitSet(ByVal oGatewayItem As JALBERIO.Common.Items.IN2ObjectItem) As Integer
            Dim strObjNro As String = oGatewayItem.ObjNumber
            Dim strAttNro As String = oGatewayItem.AttNumber

            Dim oXmlNodeSys91Attribute As Xml.XmlNode = pGetXmlNodeSys91Attribute(oGatewayItem)

            Dim nBitNumber As Integer

            If oXmlNodeSys91Attribute.Attributes.GetNamedItem("BitNumber") Is Nothing Then
                nBitNumber = -1
            Else
                nBitNumber = Short.Parse(oXmlNodeSys91Attribute.Attributes.GetNamedItem("BitNumber").Value)
            End If

            Return nBitNumber

        End Function


        ''' <summary>
        ''' The Module whose BaseAddress equals ObjNumber gives a ShortName and TypeId. The
        ''' ModuleType with that Id holds Attribute nodes whose Offset equals AttNumber, compared as
        ''' exact strings. With several such nodes, the one whose module ShortName + "_" + attribute
        ''' ShortName equals the item Name wins; for example, module "M1" and attribute "TEMP" match
        ''' an item named "M1_TEMP".
        ''' </summary>
        Private Function pGetXmlNodeSys91Attribute(ByVal oGatewayItem As JALBERIO.Common.Items.IN2ObjectItem) As Xml.XmlNode
            Dim oResXmlNode As Xml.XmlNode = Nothing

            If m_oXmlDocSys91 Is Nothing Then
                m_oXmlDocSys91 = New Xml.XmlDocument
                m_oXmlDocSys91.LoadXml(GetXmlStream(m_strDevType + "-9100.xml"))
            End If

            Dim strObjNro As String = oGatewayItem.ObjNumber
            Dim strAttNro As String = oGatewayItem.AttNumber

            Dim oAppObjItem As JALBERIO.FX.Objects.Items.ObjectItem = DirectCast(oGatewayItem, JALBERIO.FX.Objects.Items.ObjectItem)

            ' A missing module or module type yields Nothing, and the attribute reads that follow
            ' throw NullReferenceException.
            Dim oXmlNodeMod As Xml.XmlNode = m_oXmlDocSys91.SelectSingleNode("Device/Modules/Module[@BaseAddress=""" & strObjNro & """]")

            Dim strModuleName As String = oXmlNodeMod.Attributes.GetNamedItem("ShortName").Value.ToString
            Dim nTypeId As String = oXmlNodeMod.Attributes.GetNamedItem("TypeId").Value.ToString

            Dim oXmlNodeModt As Xml.XmlNode = m_oXmlDocSys91.SelectSingleNode("Device/ModuleTypes/ModuleType[@Id=""" & nTypeId & """]")

            Dim oLstNodes As Xml.XmlNodeList = oXmlNodeModt.SelectNodes("Attribute[@Offset=""" & strAttNro & """]")

            If oLstNodes.Count > 1 Then
                For Each oXmlNode As Xml.XmlNode In oLstNodes
                    Dim tmpItemName As String = strModuleName + "_" + oXmlNode.Attributes.GetNamedItem("ShortName").Value.ToString
                    If tmpItemName = oAppObjItem.Name Then
                        oResXmlNode = oXmlNode
                        Exit For
                    End If
                Next
            Else
                ' With zero matching nodes, the XmlNodeList indexer returns Nothing, as the loop
                ' above does when no name matches; the assert reports it only in debug builds.
                oResXmlNode = oLstNodes(0)
            End If

            Debug.Assert(Not oResXmlNode Is Nothing, "pGetXmlNodeSys91Attribute() - Item not found.")
            Return oResXmlNode
        End Function


        ''' <summary>
        ''' Passes the compiled bytes to ExportManager.ByteToHex, so it has the same effects on
        ''' appObj.FWDimension as CompileObject.
        ''' </summary>
        Public Overrides Function ExportObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As String
            Return ExportManager.ByteToHex(CompileObject(appObj))
        End Function

        ''' <summary>
        ''' Relies on m_nNumInps and m_nNumOuts already set by CompileObject. Inputs and outputs
        ''' take one bit each, rounded up to whole bytes by (n + 7) \ 8, so 9 gives 2. The first
        ''' part is padded to even, then the second part is added and padded again. Example: 2
        ''' inputs of SizeArea1 2, one output of SizeArea1 2 and SizeArea2 3, and ShDB 0 give 6 + 2
        ''' + 3 = 11, padded to 12, then 12 + 6 + 1 + 1 + 4 + 2 = 26.
        ''' </summary>
        Private Function pCalculateDDBSize(ByVal appObj As JALBERIO.FX.Objects.AppObject) As Integer
            Dim nDDBSize As Integer

            ' Initializing Counters
            Dim nBinInpBytes As Integer = (m_nNumInps + 7) \ 8
            Dim nBin_Out_Bytes As Integer = (m_nNumOuts + 7) \ 8

            Dim nSnsrInpDescriptorSize As Integer = 0

            ' A: Calculating Boards Configuration Info
            ' 1- Adding the Inputs (oin)
            For Each oGtwInput As JALBERIO.FX.Objects.Gateway.GatewayInput In appObj.Inputs
                ' Same filter as CompileObject, so the descriptor sum covers exactly the counted
                ' inputs.
                If (oGtwInput.IsConnected) And (oGtwInput.Reference <> "") Then
                    Dim oN2Item As JALBERIO.Common.Items.IN2ObjectItem = oGtwInput
                    nSnsrInpDescriptorSize += pGetSizeArea1(pGetSys91ItemSizeID(oN2Item))

                End If
            Next

            'Adding outputs (O1, O2, O3)
            Dim nSnsrOutDescriptorSize As Integer = 0
            Dim nExecDescriptorSize As Integer = 0
            ' Casting each output to GatewayOutput throws InvalidCastException for any other
            ' output type.
            For Each oOut As JALBERIO.FX.Objects.Gateway.GatewayOutput In appObj.Outputs
                Dim oN2Item As JALBERIO.Common.Items.IN2ObjectItem = oOut
                nSnsrOutDescriptorSize += pGetSizeArea1(pGetSys91ItemSizeID(oN2Item))
                nExecDescriptorSize += pGetSizeArea2(pGetSys91ItemSizeID(oN2Item))
            Next

            nDDBSize = DDB_HEADER_SIZE + (m_nNumOuts * DDB_OUTREF_SIZE) + nExecDescriptorSize

            If nDDBSize Mod 2 <> 0 Then nDDBSize += 1

            nDDBSize += appObj.FWDimension.ShDB _
                                + DDB_HEADER_SIZE _
                                + nBinInpBytes _
                                + nBin_Out_Bytes _
                                + nSnsrInpDescriptorSize _
                                + nSnsrOutDescriptorSize

            If nDDBSize Mod 2 <> 0 Then nDDBSize += 1

            Return nDDBSize
        End Function


        ''' <summary>
        ''' SizeArea1 of a size ID in GatewayInfo.xml. The document is loaded once and shared with
        ''' pGetSizeArea2, and an unknown ID throws NullReferenceException.
        ''' </summary>
        Private Function pGetSizeArea1(ByVal nSizeID As Integer) As Integer
            If m_oXmlDocGatewayInfo Is Nothing Then
                m_oXmlDocGatewayInfo = New Xml.XmlDocument
                m_oXmlDocGatewayInfo.LoadXml(GetXmlStream("GatewayInfo.xml"))
            End If

            Dim strSizeID As String = nSizeID.ToString.Trim
            Dim oXmlNode As Xml.XmlNode = m_oXmlDocGatewayInfo.SelectSingleNode("GatewayInfo/SizeDefs/SizeDef[@ID=""" & strSizeID & """]")

            Return Short.Parse(oXmlNode.Attributes.GetNamedItem("SizeArea1").Value.ToString)
        End Function

        ''' <summary>
        ''' Same lookup as pGetSizeArea1 but reads SizeArea2, which is used only for the output
        ''' execution descriptors in the DDB size.
        ''' </summary>
        Private Function pGetSizeArea2(ByVal nSizeID As Integer) As Integer
            If m_oXmlDocGatewayInfo Is Nothing Then
                m_oXmlDocGatewayInfo = New Xml.XmlDocument
                m_oXmlDocGatewayInfo.LoadXml(GetXmlStream("GatewayInfo.xml"))
            End If

            Dim strSizeID As String = nSizeID.ToString.Trim
            Dim oXmlNode As Xml.XmlNode = m_oXmlDocGatewayInfo.SelectSingleNode("GatewayInfo/SizeDefs/SizeDef[@ID=""" & strSizeID & """]")


            Return Short.Parse(oXmlNode.Attributes.GetNamedItem("SizeArea2").Value.ToString)
        End Function


#End Region

    End Class
End Namespace
