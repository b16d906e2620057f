' Gateway-specific stage of the N2 object compilation. BuildItem records the gateway's device
' address, collects the items to encode and sets aside the Address and Disable inputs.
' CompileDeviceInfo and CalculateDDBSize then read that state, so the base class must call
' BuildItem before either of them. A connected input with a non-empty reference becomes an encoded
' item. An unconnected input with a matching name and compatible list contributes only its
' firmware bytes to the 5-byte device-info block.
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Objects.Gateway

Namespace JALBERIO.FX.Compilers
    Public Class N2GatewayCompiler : Inherits N2ObjectCompiler


        ''' <summary>
        ''' Stored as the connected-device count, which the base class writes into byte 1 of the
        ''' device descriptor.
        ''' </summary>
        Const K_NUM_DEVICES As Integer = 1
        Const K_ADDRESS_INPUT_NAME = "Address"
        Const K_ENABLE_INPUT_NAME = "Disable"

        Const K_ADDRESS_INPUT_COMPATIBLE_LIST = "10175"
        Const K_ENABLE_INPUT_COMPATIBLE_LIST = "10149"

        ''' <summary>
        ''' Set by BuildItem when a matching input is found. CompileDeviceInfo writes zeros in place
        ''' of its bytes while this is Nothing.
        ''' </summary>
        Private m_oInputAddress As JALBERIO.FX.Objects.Input
        Private m_oInputEnable As JALBERIO.FX.Objects.Input

        Protected Overrides Sub BuildItem(ByVal appObj As FX.Objects.AppObject)
            'Assign Connected Devices
            m_nConnectedDevice = K_NUM_DEVICES
            ' Five is the length of the block CompileDeviceInfo returns. The base class adds 21 to
            ' it to get the offset of the first input record, 26.
            m_nFixCDBLen = 5


            ' assign the Address(Gateway_ID) property of the Gateway object
            m_arrFixObjItem.Add(DirectCast(appObj, JALBERIO.FX.Objects.Gateway.GatewayObject).DeviceAddress)

            Dim oInput As JALBERIO.FX.Objects.Input
            Dim oOutput As FX.Objects.Output
            Dim oAttribute As JALBERIO.FX.Objects.Attribute
            Dim oGatewayInput As JALBERIO.FX.Objects.Gateway.GatewayInput

            For Each oInput In appObj.Inputs
                oGatewayInput = DirectCast(oInput, JALBERIO.FX.Objects.Gateway.GatewayInput)
                ' CalculateDDBSize applies this same connected-and-referenced test, so its area
                ' sum covers exactly the inputs counted here.
                If (oGatewayInput.IsConnected = True) And (oGatewayInput.Reference <> "") Then
                    m_nNumInps = m_nNumInps + 1
                    m_arrVarObjItem.Add(oInput)
                Else
                    ' Both the name and the trimmed compatible list must match before an
                    ' unconnected input is taken as the address or enable source.
                    If ((oGatewayInput.Name = K_ADDRESS_INPUT_NAME) And (oInput.CompatibleList.ToString.Trim = K_ADDRESS_INPUT_COMPATIBLE_LIST)) Then
                        m_oInputAddress = oGatewayInput
                    End If
                    If ((oGatewayInput.Name = K_ENABLE_INPUT_NAME) And (oInput.CompatibleList.ToString.Trim = K_ENABLE_INPUT_COMPATIBLE_LIST)) Then
                        m_oInputEnable = oGatewayInput
                    End If
                End If
            Next

            ' Outputs are counted and encoded whether or not they are connected.
            For Each oOutput In appObj.Outputs
                m_nNumOuts = m_nNumOuts + 1
                m_arrVarObjItem.Add(oOutput)
            Next

            For Each oAttribute In appObj.Attributes
                m_nNumAtts = m_nNumAtts + 1
                m_arrVarObjItem.Add(oAttribute)
                ' Each attribute adds its 4-byte record header plus its type length. For example,
                ' a 2-byte type adds 6 bytes to the attribute area used in the CDB length.
                m_nAttribsSize += (DIM_SNSR_ATT_HEADER_SIZE + (oAttribute.Type.Length))
            Next

        End Sub

        Protected Overrides Function CompileDeviceInfo() As Byte()

            ' New Byte(4) gives five bytes. Bytes 0–1 hold the Address input's firmware bytes,
            ' byte 2 the device address, and bytes 3–4 the Disable input's firmware bytes.
            Dim arrDeviceInfo As Byte() = New Byte(4) {}
            Dim nImMAC As Byte

            If m_oInputAddress Is Nothing Then
                arrDeviceInfo(0) = 0
                arrDeviceInfo(1) = 0
            Else
                arrDeviceInfo(0) = m_oInputAddress.FWInfo.Raw(0)
                arrDeviceInfo(1) = m_oInputAddress.FWInfo.Raw(1)
            End If
            If m_oInputEnable Is Nothing Then
                arrDeviceInfo(3) = 0
                arrDeviceInfo(4) = 0
            Else
                arrDeviceInfo(3) = m_oInputEnable.FWInfo.Raw(0)
                arrDeviceInfo(4) = m_oInputEnable.FWInfo.Raw(1)
            End If

            ' Index 0 is the DeviceAddress that BuildItem added first. The narrowing to Byte
            ' requires the address to fit in 0–255.
            nImMAC = m_arrFixObjItem.Item(0)

            arrDeviceInfo(2) = nImMAC

            Return arrDeviceInfo


        End Function

        Protected Overrides Function GetOverrideBitValue(ByVal oN2ObjectItem As IN2ObjectItem) As Boolean

            ' The override bit in an item's control byte is set only for items whose protocol
            ' command is WhiteCMD.
            Return oN2ObjectItem.ProtocolCommand = eProtocolCommand.WhiteCMD

        End Function


        Protected Overrides Function CalculateDDBSize(ByVal appObj As FX.Objects.AppObject) As Integer

            Dim nReturn As Integer
            Dim nBytesInputMode As Integer
            Dim nAreaSize As Integer
            Dim nOutputAreaSize As Integer
            Dim nNumBytesOuputMode As Integer
            Dim nTotalAreaSize As Integer

            Dim oGateNetInput As JALBERIO.FX.Objects.Gateway.GatewayInput
            Dim oGateNetOutput As JALBERIO.FX.Objects.Gateway.GatewayOutput

            ' Rounds up to one mode bit per item. For example, 9 inputs need 2 bytes and 8 inputs
            ' need 1 byte.
            nBytesInputMode = (m_nNumInps + 7) \ 8
            nNumBytesOuputMode = (m_nNumOuts + 7) \ 8

            'Calcola la Dimensione dell'Area 1 relativa agli ingressi e uscite collegati
            nAreaSize = 0
            For Each oGateNetInput In appObj.Inputs
                'escludo gli ingressi non connessi
                If ((oGateNetInput.IsConnected) And (oGateNetInput.Reference <> "")) Then
                    nAreaSize += GetSizeArea1(GetN2ItemSizeID(oGateNetInput))
                End If
            Next

            nTotalAreaSize = 0
            nOutputAreaSize = 0
            ' Each output's area size is added twice: once into the first, padded block and once
            ' into the second block.
            For Each oGateNetOutput In appObj.Outputs
                nTotalAreaSize += GetSizeArea1(GetN2ItemSizeID(oGateNetOutput))
                nOutputAreaSize += GetSizeArea1(GetN2ItemSizeID(oGateNetOutput))
            Next

            '6 numero e byte modo + (2 byte modo in ogni uscita(0xxxx b.m. 1xxxx bm +
            nReturn = 6 + (m_nNumOuts * 2) + nTotalAreaSize
            ' Pads the first block to an even length before the second block is added.
            If nReturn Mod 2 <> 0 Then
                nReturn += 1
            End If

            ' Worked example: 3 connected inputs with area 2, 2 outputs with area 4, and ShDB 0.
            ' The first block is 6+4+8 = 18, already even. The second block is 0+6+1+1+6+8 = 22,
            ' giving a total of 40.
            nReturn += (appObj.FWDimension.ShDB + 6 + nBytesInputMode + nNumBytesOuputMode + nAreaSize + nOutputAreaSize)

            If nReturn Mod 2 <> 0 Then
                nReturn += 1
            End If

            Return nReturn

        End Function
    End Class
End Namespace
