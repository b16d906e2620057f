' Tree node for an XP point, labelled with its software port name and given an analog or digital
' icon. New nodes show the unused icons by default, or the caller's indices. SetSWPort binds a
' software port and relabels the node with that port's name. After that, RefreshIcon switches the
' icon to a used or alert state. RefreshIcon changes nothing until a port has been bound.
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Applications

Public Class xpPointNode
    Inherits TreeNode
    Private moXPpoint As XPPoint
    Private moSWPort As SWPort

    Public Sub New(ByVal xpPoint As XPPoint)
        Text = xpPoint.SwPortName
        moXPpoint = xpPoint

        ' Point types other than Analog and Digital leave the image indices at the TreeNode
        ' defaults.
        Select Case xpPoint.PointType
            Case ePortType.Analog
                ImageIndex = UI.ImageIndex.ANALOG_PORT_NODE_UNUSED
                SelectedImageIndex = UI.ImageIndex.ANALOG_PORT_NODE_UNUSED

            Case ePortType.Digital
                ImageIndex = UI.ImageIndex.DIGITAL_PORT_NODE_UNUSED
                SelectedImageIndex = UI.ImageIndex.DIGITAL_PORT_NODE_UNUSED
        End Select

    End Sub

    ''' <summary>
    ''' Lets the caller choose which image index each point type shows, in place of the unused
    ''' icons.
    ''' </summary>
    Public Sub New(ByVal xpPoint As XPPoint, ByVal anaImgIndex As Integer, ByVal diglImgIndex As Integer)
        Text = xpPoint.SwPortName
        moXPpoint = xpPoint

        Select Case xpPoint.PointType
            Case ePortType.Analog

                ImageIndex = anaImgIndex
                SelectedImageIndex = anaImgIndex

            Case ePortType.Digital

                ImageIndex = diglImgIndex
                SelectedImageIndex = diglImgIndex
        End Select

    End Sub

    Friend Sub SetSWPort(ByVal swPort As SWPort)
        moSWPort = swPort
        Text = swPort.Name
    End Sub

    Public ReadOnly Property XPPoint() As XPPoint
        Get
            Return moXPpoint
        End Get
    End Property

    Public Sub RefreshIcon()
        If moSWPort Is Nothing Then
        Else
            ' Any channel type that is not Analog gets the digital used icon.
            If moSWPort.Type = JALBERIO.Common.Devices.eChannelType.Analog Then
                If moSWPort.Direction = JALBERIO.Common.Items.eDirection.Input Then
                    ' Analog inputs show the alert icon until their port has a fixed type. The
                    ' CType conversion throws if an analog input port is not an AIPort.
                    If CType(moSWPort, AIPort).HasFixedType Then
                        ImageIndex = UI.ImageIndex.ANALOG_PORT_NODE_USED
                        SelectedImageIndex = UI.ImageIndex.ANALOG_PORT_NODE_USED
                    Else
                        ImageIndex = UI.ImageIndex.ANALOG_PORT_NODE_ALERT
                        SelectedImageIndex = UI.ImageIndex.ANALOG_PORT_NODE_ALERT
                    End If
                Else
                    ImageIndex = UI.ImageIndex.ANALOG_PORT_NODE_USED
                    SelectedImageIndex = UI.ImageIndex.ANALOG_PORT_NODE_USED
                End If
            Else
                ImageIndex = UI.ImageIndex.DIGITAL_PORT_NODE_USED
                SelectedImageIndex = UI.ImageIndex.DIGITAL_PORT_NODE_USED

            End If
        End If

    End Sub
End Class
