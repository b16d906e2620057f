' Lays out a room-sensor object for the N2 compiler base class by sorting its items into two parts
' and counting sizes in the inherited m_n fields. The variable part holds connected sensor inputs,
' leading outputs and sensor attributes, and the fixed part holds all other inputs and attributes.
' Fixed items become a 5-byte device-info block, and the DDB size is computed from connected
' inputs and outputs with even-byte padding. BuildItem changes the model by marking outputs as
' connected, which changes what CalculateDDBSize counts if it runs afterwards.
Imports JALBERIO.FX.Profiles.N2
Imports JALBERIO.Common.Items

Namespace JALBERIO.FX.Compilers
    Public Class RoomSensorCompiler
        Inherits N2ObjectCompiler

        Protected Overrides Sub BuildItem(ByVal appObj As JALBERIO.FX.Objects.AppObject)
            m_nConnectedDevice = CType(appObj, JALBERIO.FX.Objects.RoomSensorObject).NumOfConnectedDevice

            Dim inp As JALBERIO.FX.Objects.Input
            For Each inp In appObj.Inputs
                If TypeOf inp Is JALBERIO.FX.Objects.RoomSensorInput Then
                    If CType(inp, JALBERIO.FX.Objects.RoomSensorInput).IsConnected Then
                        m_nNumInps += 1
                        m_arrVarObjItem.Add(inp)
                    End If
                Else
                    m_nFixCDBLen += inp.FWInfo.Size
                    m_arrFixObjItem.Add(inp)
                End If
            Next

            Dim i As Integer
            ' m_nNumOuts becomes one past the highest connected output index. Every output must be
            ' a RoomSensorOutput, or the cast throws.
            For i = 0 To appObj.Outputs.Count - 1
                If CType(appObj.Outputs(i), JALBERIO.FX.Objects.RoomSensorOutput).IsConnected Then
                    m_nNumOuts = i + 1
                End If
            Next

            ' Gaps are filled: outputs 0 to 4 with only 1 and 3 connected give m_nNumOuts 4, so
            ' outputs 0 to 3 are marked connected and added in order.
            For i = 0 To m_nNumOuts - 1
                CType(appObj.Outputs(i), JALBERIO.FX.Objects.RoomSensorOutput).IsConnected = True
                m_arrVarObjItem.Add(appObj.Outputs(i))
            Next

            Dim att As JALBERIO.FX.Objects.Attribute
            For Each att In appObj.Attributes
                If TypeOf att Is JALBERIO.FX.Objects.RoomSensorAttribute Then
                    m_nNumAtts += 1
                    ' Region_5 attributes take a fixed 8 bytes, and others take 4 plus their type
                    ' length.
                    If att.Type.TypeInfo.N2NativeRegion = JALBERIO.Common.Types.eN2Type.Region_5 Then
                        m_nAttribsSize += 8
                    Else
                        m_nAttribsSize += 4 + att.Type.Length
                    End If
                    m_arrVarObjItem.Add(att)
                Else
                    m_nFixCDBLen += att.FWInfo.Size
                    m_arrFixObjItem.Add(att)
                End If
            Next

        End Sub

        Protected Overrides Function CompileDeviceInfo() As Byte()
            ' The buffer holds five bytes, indexes 0 to 4, so each fixed item's offset plus raw
            ' length must fit inside it.
            Dim infoBytes(4) As Byte
            For Each item As JALBERIO.FX.Objects.ObjectItem In m_arrFixObjItem
                If TypeOf item Is JALBERIO.FX.Objects.Attribute Then
                    ' Attributes are refreshed from their current value first, while inputs keep
                    ' their stored raw bytes.
                    Converter.ValueToRaw(CType(item, JALBERIO.Common.Items.IItem), True).CopyTo(item.FWInfo.Raw, 0)
                End If
                item.FWInfo.Raw.CopyTo(infoBytes, item.FWInfo.Offset)
            Next

            Return infoBytes
        End Function

        Protected Overrides Function GetOverrideBitValue(ByVal oN2ObjectItem As IN2ObjectItem) As Boolean
            Return oN2ObjectItem.ProtocolCommand = eProtocolCommand.AlarmMask
        End Function

        Protected Overrides Function CalculateDDBSize(ByVal appObj As JALBERIO.FX.Objects.AppObject) As Integer
            Dim nDDBSize As Integer
            'calcola la dimensione del campo Input
            Dim tmpInputSize As Integer = 0
            Dim NumInputBits As Integer = 0
            Dim inpObjItem As JALBERIO.FX.Objects.ObjectItem
            ' Inputs of other classes belong to the fixed part and are not counted here.
            For Each inpObjItem In appObj.Inputs
                If TypeOf inpObjItem Is JALBERIO.FX.Objects.RoomSensorInput Then
                    Dim tmpRoomSensorInput As JALBERIO.FX.Objects.RoomSensorInput = CType(inpObjItem, JALBERIO.FX.Objects.RoomSensorInput)
                    If tmpRoomSensorInput.IsConnected Then
                        tmpInputSize += GetSizeArea1(GetN2ItemSizeID(tmpRoomSensorInput))
                        NumInputBits += 1
                    End If
                End If
            Next
            'calcola la dimensione del campo Output
            Dim tmpOutputSize As Integer = 0
            Dim outputBitsSize As Integer = 0
            Dim NumOutputBits As Integer = 0

            Dim OutObjItem As JALBERIO.FX.Objects.ObjectItem
            For Each OutObjItem In appObj.Outputs
                If TypeOf OutObjItem Is JALBERIO.FX.Objects.RoomSensorOutput Then
                    Dim tmpRoomSensorOutput As JALBERIO.FX.Objects.RoomSensorOutput = CType(OutObjItem, JALBERIO.FX.Objects.RoomSensorOutput)
                    'connesso
                    If tmpRoomSensorOutput.IsConnected Then
                        ' Each connected output's size enters both outputBitsSize, used in the
                        ' fixed part below, and tmpOutputSize, so it counts twice in the total.
                        outputBitsSize += GetSizeArea1(GetN2ItemSizeID(tmpRoomSensorOutput))
                        tmpOutputSize += GetSizeArea1(GetN2ItemSizeID(tmpRoomSensorOutput))
                        NumOutputBits += 1
                    End If
                End If
            Next

            ' Bit counts round up to whole bytes, so 9 bits need 2 bytes.
            Dim inputBytesSize As Integer = (NumInputBits + 7) \ 8
            Dim outputBytesSize As Integer = (NumOutputBits + 7) \ 8
            'fix dimension ddb
            nDDBSize = 4 + 1 + 1 + (m_nNumOuts * 2) + outputBitsSize
            If (nDDBSize Mod 2 = 0) = False Then
                nDDBSize += 1
            End If

            nDDBSize += appObj.FWDimension.ShDB + 6 + inputBytesSize + outputBytesSize + tmpInputSize + tmpOutputSize

            'padding nDDBSize
            If (nDDBSize Mod 2 = 0) = False Then
                nDDBSize += 1
            End If

            Return nDDBSize
        End Function

    End Class
End Namespace
