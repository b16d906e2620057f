' Turns an application object into a Ports collection of software ports. A hardware object gives
' one port per channel number, analog or digital by its supported channel type, keyed "<object
' key>\P<index>". An XTXP object gives one port per input and output point of each expansion
' module, with channel numbers after hwCount and keys "<object key>\Pxt<n>". It also writes the
' port name and index back onto each point. Signal types come from the list passed to the
' constructor, except XP102 points, which use their module's own list and an ID from pGetFwID. Any
' other object gives an empty collection.
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Types.Signals

Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Objects


Namespace JALBERIO.FX.Applications
    Public NotInheritable Class PortBuilder

        ''' <summary>
        ''' signTypes is the list used for sensor-setup lookups by name and for the binary type at
        ''' index 0.
        ''' </summary>
        Public Sub New(ByVal HwPorts As HWPorts, ByVal signTypes As SignalTypes)

            moSignalTypes = signTypes
            moHwPorts = HwPorts

        End Sub

        ''' <summary>
        ''' hwCount shifts the extension channel numbers so they follow the on-board ones. With
        ''' hwCount 8, the first extension port gets channel 9.
        ''' </summary>
        Public Function Build(ByVal oAppObj As AppObject, ByVal hwCount As Integer) As Ports.Ports ' hwCount = Maximum number of Hardware AIs/DIs/AOs/DOs per device

            Dim oPorts As New Ports.Ports
            Dim oPort As SWPort
            Dim oHwObject As HWObject
            Dim oXT_XPObject As XTXPObject
            Dim channels() As Short
            Dim SignTypeFromInputCombo As SignalType
            Dim direction As eDirection
            Dim num As Integer
            Dim signTypeType As ePortType
            Dim Port_StartAddress As String
            Dim oModul As XPModule
            Dim xtxp_address As Integer
            Dim nbPoint As Integer
            Dim nbPorts As Integer = 0
            Dim oInputPoint As XPPoint
            Dim oOutputPoint As XPPoint
            Dim newSign As String
            Dim byNewFwID As Byte

            If TypeOf oAppObj Is HWObject Then
                oHwObject = DirectCast(oAppObj, HWObject)
                ' The hardware object gives its signal as a channel type.
                signTypeType = If(oHwObject.SupportedSignal = JALBERIO.Common.Devices.eChannelType.AnalogType, ePortType.Analog, ePortType.Digital)
                direction = oHwObject.Direction
                ' Analog ports take the type chosen by the sensor-setup attribute. Digital ports
                ' take the binary type.
                If signTypeType = ePortType.Analog Then ' Only for Analog Input
                    SignTypeFromInputCombo = pGetSignalType(oHwObject)
                Else
                    SignTypeFromInputCombo = pGetBinarySignalType()
                End If

                channels = pChannels(oHwObject)
                ' The key index is the position in the channel array, not the channel number.
                ' Channels {3, 5} give ports on channels 3 and 5 keyed "…\P0" and "…\P1".
                For num = 0 To channels.Length - 1
                    oPort = pBuildPort(oHwObject.UserName, channels(num), direction, signTypeType, SignTypeFromInputCombo)
                    Port_StartAddress = (oHwObject.Key & "\P" & num)
                    oPort.SetKey(Port_StartAddress)
                    oPorts.Add(oPort)
                Next num
            ElseIf TypeOf oAppObj Is XTXPObject Then
                oXT_XPObject = DirectCast(oAppObj, XTXPObject)
                ' The instance number serves as the XTXP address for every port of this object.
                xtxp_address = oXT_XPObject.NumOfInstance
                For Each oModul In oXT_XPObject.ExpModules
                    ' nbPoint restarts at 1 for each module, while nbPorts counts across all
                    ' modules of the object. With hwCount 8, a module with two inputs followed by
                    ' a module with one input gives channels 9, 10, 11 and keys Pxt1 to Pxt3. The
                    ' names are Ext. Channel_1 and _2 for the first module, then Ext. Channel_1
                    ' again for the second.
                    nbPoint = 1
                    For Each oInputPoint In oModul.XPInputPoints
                        ' An XP102 point reads its signal from attribute 0 and maps it through
                        ' pGetFwID to an entry of the module's list. Other modules always get the
                        ' binary type.
                        If oModul.Name = "XP102" Then
                            newSign = DirectCast(oInputPoint.PointAttributes(0).Value, EnumValue).ToState().Name
                            byNewFwID = pGetFwID(newSign, oInputPoint)
                            nbPorts = nbPorts + 1
                            ' The lookup uses both ID and direction and gives Nothing if the
                            ' module lists no such type.
                            SignTypeFromInputCombo = oModul.SignalTypes.Item(byNewFwID, eDirection.Input)
                            ' nbPorts is passed as the channel address, so it matches the number
                            ' in the key.
                            oPort = pBuildPort("Ext. Channel_" & nbPoint, CType(hwCount + nbPorts, Short), oInputPoint.Direction, oInputPoint.PointType, SignTypeFromInputCombo, xtxp_address, nbPorts)
                            oInputPoint.SwPortName = "Ext. Channel_" & nbPoint
                            ' Writing the name and index back lets the point be matched to the
                            ' port it produced.
                            oInputPoint.AppIndex = CType(hwCount + nbPorts, Short)
                            Port_StartAddress = (oXT_XPObject.Key & "\Pxt" & nbPorts)
                            oPort.SetKey(Port_StartAddress)
                            oPorts.Add(oPort)
                            nbPoint = nbPoint + 1
                        Else
                            nbPorts = nbPorts + 1
                            SignTypeFromInputCombo = pGetBinarySignalType()
                            oPort = pBuildPort("Ext. Channel_" & nbPoint, CType(hwCount + nbPorts, Short), oInputPoint.Direction, oInputPoint.PointType, SignTypeFromInputCombo, xtxp_address, nbPorts)
                            oInputPoint.SwPortName = "Ext. Channel_" & nbPoint
                            oInputPoint.AppIndex = CType(hwCount + nbPorts, Short)
                            Port_StartAddress = (oXT_XPObject.Key & "\Pxt" & nbPorts)
                            oPort.SetKey(Port_StartAddress)
                            oPorts.Add(oPort)
                            nbPoint = nbPoint + 1
                        End If
                    Next

                    ' A module's outputs continue the same numbering after its inputs.
                    For Each oOutputPoint In oModul.XPOutputPoints
                        If oModul.Name = "XP102" Then
                            ' Outputs use the enum value's string form instead of the state name.
                            ' pGetFwID does not read the name for outputs.
                            newSign = DirectCast(oOutputPoint.PointAttributes(0).Value, EnumValue).ToString()
                            byNewFwID = pGetFwID(newSign, oOutputPoint)
                            nbPorts = nbPorts + 1
                            SignTypeFromInputCombo = oModul.SignalTypes.Item(byNewFwID, eDirection.Output)
                            oPort = pBuildPort("Ext. Channel_" & nbPoint, CType(hwCount + nbPorts, Short), oOutputPoint.Direction, oOutputPoint.PointType, SignTypeFromInputCombo, xtxp_address, nbPorts)
                            oOutputPoint.SwPortName = "Ext. Channel_" & nbPoint
                            oOutputPoint.AppIndex = CType(hwCount + nbPorts, Short)
                            Port_StartAddress = (oXT_XPObject.Key & "\Pxt" & nbPorts)
                            oPort.SetKey(Port_StartAddress)
                            oPorts.Add(oPort)
                            nbPoint = nbPoint + 1
                        Else
                            nbPorts = nbPorts + 1
                            SignTypeFromInputCombo = pGetBinarySignalType()
                            oPort = pBuildPort("Ext. Channel_" & nbPoint, CType(hwCount + nbPorts, Short), oOutputPoint.Direction, oOutputPoint.PointType, SignTypeFromInputCombo, xtxp_address, nbPorts)
                            oOutputPoint.SwPortName = "Ext. Channel_" & nbPoint
                            oOutputPoint.AppIndex = CType(hwCount + nbPorts, Short)
                            Port_StartAddress = (oXT_XPObject.Key & "\Pxt" & nbPorts)
                            oPort.SetKey(Port_StartAddress)
                            oPorts.Add(oPort)
                            nbPoint = nbPoint + 1
                        End If
                    Next
                Next
            End If
            Return oPorts

        End Function
        ''' <summary>
        ''' For inputs the ID depends on the signal name and, for "Linear", on attributes. Range 0
        ''' gives 1 and any other Range gives 2. Suppression 1 replaces that with 65 or 66.
        ''' Square_root 1 is checked last and wins, giving 33 or 34. Example: Range 1 with both
        ''' flags at 1 goes 2, then 66, then 34. An unlisted name leaves 0.
        ''' </summary>
        Private Function pGetFwID(ByVal sID As String, ByVal oXPpoint As XPPoint) As Byte
            Dim byID As Byte
            Dim nTypePoint As Single
            If oXPpoint.Direction = eDirection.Input Then
                Select Case sID
                    Case "Linear"
                        If oXPpoint.PointAttributes("Range").Value.ToSingle() = 0 Then
                            byID = 1
                            If oXPpoint.PointAttributes("Suppression").Value.ToSingle() = 1 Then
                                byID = 65
                            End If
                            If oXPpoint.PointAttributes("Square_root").Value.ToSingle() = 1 Then
                                byID = 32 + 1
                            End If
                        Else
                            byID = 2
                            If oXPpoint.PointAttributes("Suppression").Value.ToSingle() = 1 Then
                                byID = 66
                            End If
                            If oXPpoint.PointAttributes("Square_root").Value.ToSingle() = 1 Then
                                byID = 32 + 2
                            End If
                        End If
                    Case "Nickel1000"
                        byID = 8

                    Case "Nickel1000_ER"
                        byID = 32 + 8

                    Case "A99"
                        byID = 6

                    Case "Pt1000"
                        byID = 9

                    Case "Nickel1000_LG"
                        byID = 72
                End Select
            Else
                ' For outputs only the "Type" attribute counts: 1, 2 and 3 give 0, 1 and 2. Type 0
                ' or any other value leaves the default 0.
                nTypePoint = oXPpoint.PointAttributes("Type").Value.ToSingle()
                If nTypePoint = 0 Then
                ElseIf nTypePoint = 1 Then
                    byID = 0
                ElseIf nTypePoint = 2 Then
                    byID = 1
                ElseIf nTypePoint = 3 Then
                    byID = 2
                End If
            End If
            Return byID
        End Function

        ''' <summary>
        ''' Returns Nothing when the type is neither Analog nor Digital or the direction is neither
        ''' Input nor Output.
        ''' </summary>
        Private Function pBuildPort(ByVal name As String, ByVal numCh As Short, ByVal direction As eDirection, ByVal type As ePortType, ByVal signType As SignalType) As SWPort
            Dim oPort As SWPort = Nothing

            If type = ePortType.Analog Then
                If direction = eDirection.Input Then
                    oPort = New AIPort(name, numCh, signType)
                ElseIf direction = eDirection.Output Then
                    oPort = New AOPort(name, numCh, signType)
                End If
            ElseIf type = ePortType.Digital Then
                If direction = eDirection.Input Then
                    oPort = New DIPort(name, numCh, signType)
                ElseIf direction = eDirection.Output Then
                    oPort = New DOPort(name, numCh, signType)
                End If
            End If
            Return oPort

        End Function
        ''' <summary>
        ''' Same choice as the overload above, but it uses the XTXP constructors so each port
        ''' carries its expansion and channel addresses.
        ''' </summary>
        Private Function pBuildPort(ByVal name As String, ByVal numCh As Short, ByVal direction As eDirection, ByVal type As ePortType, ByVal signType As SignalType, ByVal XTXP_Addr As Integer, ByVal channelAddr As Integer) As SWPort
            Dim sPort As SWPort = Nothing

            If type = ePortType.Analog Then
                If direction = eDirection.Input Then
                    sPort = New AIPort(name, numCh, signType, XTXP_Addr, channelAddr)
                ElseIf direction = eDirection.Output Then
                    sPort = New AOPort(name, numCh, signType, XTXP_Addr, channelAddr)
                End If
            ElseIf type = ePortType.Digital Then
                If direction = eDirection.Input Then
                    sPort = New DIPort(name, numCh, signType, XTXP_Addr, channelAddr)
                ElseIf direction = eDirection.Output Then
                    sPort = New DOPort(name, numCh, signType, XTXP_Addr, channelAddr)
                End If
            End If
            Return sPort

        End Function
        ''' <summary>
        ''' Takes the first HWAttribute marked as sensor setup and looks up its enum state's name
        ''' together with the object's direction. The result is Nothing if there is no such
        ''' attribute or no matching type.
        ''' </summary>
        Private Function pGetSignalType(ByVal hwObject As HWObject) As SignalType

            Dim oEnumValue As EnumValue = Nothing
            Dim signalType As SignalType = Nothing
            Dim s As String
            Dim oHwAttribute As HWAttribute

            For Each oAttribute As Attribute In hwObject.Attributes
                If TypeOf oAttribute Is HWAttribute Then
                    oHwAttribute = DirectCast(oAttribute, HWAttribute)
                    If oHwAttribute.IsSensorSetup Then
                        oEnumValue = DirectCast(oHwAttribute.Value, EnumValue)
                        Exit For
                    End If
                End If
            Next
            If Not oEnumValue Is Nothing Then
                s = oEnumValue.ToState.Name
                signalType = moSignalTypes.Item(s, hwObject.Direction)
            End If
            Return signalType

        End Function

        ''' <summary>
        ''' The entry at index 0 of the list is taken as the binary signal type.
        ''' </summary>
        Private Function pGetBinarySignalType() As SignalType
            Return moSignalTypes.Item(0)
        End Function

        Private Function pChannels(ByVal hwObject As HWObject) As Short()

            Return hwObject.ChannelNumbers

        End Function

        ''' <summary>
        ''' Creates an array of the same element type and copies as many elements as both sizes
        ''' allow. A smaller size truncates the array; a larger one leaves default values at the
        ''' end.
        ''' </summary>
        Private Function ResizeArray(ByVal aOrig As System.Array, ByVal iNewSize As Integer) As System.Array

            Dim oType As System.Type = aOrig.GetType().GetElementType()
            Dim aNew As System.Array = System.Array.CreateInstance(oType, iNewSize)
            System.Array.Copy(aOrig, 0, aNew, 0, Math.Min(aOrig.Length, iNewSize))

            Return aNew

        End Function

#Region " Private Fields "

        Private moHwPorts As HWPorts
        Private moSignalTypes As SignalTypes

#End Region

        Const EXTCHANNEL As String = "Ext. Channel_"

    End Class
End Namespace
