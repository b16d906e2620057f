' Builds the hardware branch of a device tree and later marks which ports an application uses. One
' constructor groups a device's own HW ports under "HW Inputs" and "HW Outputs", each split into
' Analog and Digital. The other constructor builds, for each XTXP object, a node per expansion
' module with the same grouping of points. DrawConnection later walks this layout by node text, so
' the constructor's name must be "Device Hardware" or "Extended Hardware" for it to act. It then
' links software ports to port nodes, refreshes their icons and hangs nodes for matching hardware
' objects under main ports.
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Applications

Public Class HWProfileNode
  Inherits TreeNode

  Private Const HW_INPUTs_NODE_NAME As String = "HW Inputs"
  Private Const HW_OUTPUTs_NODE_NAME As String = "HW Outputs"
  Private Const ANALOGs_NODE_NAME As String = "Analog"
  Private Const DIGITALs_NODE_NAME As String = "Digital"
  Private Const HW_PROFILE_NAME As String = "Device Hardware"
  Private Const HW_EXTENDED_IOS As String = "Extended Hardware"
  Private moDevice As Device
  ''' <summary>
  ''' The name becomes Text, which DrawConnection compares with "Device Hardware" to choose the port
  ''' layout.
  ''' </summary>
  Public Sub New(ByVal device As Device, ByVal name As String)
    MyBase.New()

    Me.Text = name

    Me.ImageIndex = 34
    Me.SelectedImageIndex = 34

    pCreateHWPorts(device, Me)
  End Sub

  ''' <summary>
  ''' DrawConnection handles this layout only when the name is "Extended Hardware".
  ''' </summary>
  Public Sub New(ByVal devApp As DeviceApplication, ByVal name As String)
    MyBase.New()

    Me.Text = name

    Me.ImageIndex = 34
    Me.SelectedImageIndex = 34

    pCreate_XTXP_Ports(devApp, Me)
  End Sub


  ''' <summary>
  ''' Creates one node per XTXP object in AppObjects, labelled with its UserName and with icon 40.
  ''' Objects of other types are skipped. Below each object comes one node per expansion module.
  ''' </summary>
  Private Sub pCreate_XTXP_Ports(ByVal devApp As DeviceApplication, ByVal extIOsNode As TreeNode)
    Dim oHWInputsNode As TreeNode
    Dim oHWOutputsNode As TreeNode
    Dim oAnaTypeNode As TreeNode
    Dim oDigTypeNode As TreeNode
    Dim oAnaOPTypeNode As TreeNode
    Dim oDigOPTypeNode As TreeNode
    Dim oPxPin As xpPointNode
    Dim oExtModNode As TreeNode = Nothing
    Dim oIosNode As TreeNode
    Dim oItem As AppObject
    Dim oExtMod As XPModule
    Dim addressNode As String
    Dim oExtInPt As XPPoint
    Dim oExtOutPt As XPPoint

    For Each oItem In devApp.AppObjects
      If TypeOf oItem Is XTXPObject Then
        oIosNode = New TreeNode(oItem.UserName, 40, 40)

        ' Modules are added in ExpModules order. DrawConnection later finds each module node by
        ' position, so this order must match that collection.
        For Each oExtMod In CType(oItem, XTXPObject).ExpModules
          addressNode = oExtMod.Name

          ' These names pick the module's icon; any other name gets the tree's default icon.
          ' XP104C and XP105C reuse the icons of XP104 and XP105, and XP106 and XP107 share one
          ' icon.
          If addressNode = "XP102" Then
            oExtModNode = New TreeNode(oExtMod.Name, 41, 41)
          ElseIf addressNode = "XP103" Then
            oExtModNode = New TreeNode(oExtMod.Name, 42, 42)
          ElseIf addressNode = "XP104" Then
            oExtModNode = New TreeNode(oExtMod.Name, 43, 43)
          ElseIf addressNode = "XP104C" Then
            oExtModNode = New TreeNode(oExtMod.Name, 43, 43)
          ElseIf addressNode = "XP105" Then
            oExtModNode = New TreeNode(oExtMod.Name, 44, 44)
          ElseIf addressNode = "XP105C" Then
            oExtModNode = New TreeNode(oExtMod.Name, 44, 44)
          ElseIf addressNode = "XP106" Then
            oExtModNode = New TreeNode(oExtMod.Name, 45, 45)
          ElseIf addressNode = "XP107" Then
            oExtModNode = New TreeNode(oExtMod.Name, 45, 45)
          Else
            oExtModNode = New TreeNode(oExtMod.Name)
          End If

          ' Fresh group nodes are made for each module, so points from different modules never
          ' share a group.
          oHWInputsNode = New TreeNode(HW_INPUTs_NODE_NAME, 17, 17)
          oAnaTypeNode = New TreeNode(ANALOGs_NODE_NAME, 21, 21)
          oDigTypeNode = New TreeNode(DIGITALs_NODE_NAME, 22, 22)

          oHWOutputsNode = New TreeNode(HW_OUTPUTs_NODE_NAME, 18, 18)
          oAnaOPTypeNode = New TreeNode(ANALOGs_NODE_NAME, 21, 21)
          oDigOPTypeNode = New TreeNode(DIGITALs_NODE_NAME, 22, 22)

          ' A point whose type is neither ANALOG nor DIGITAL gets a node that is never attached.
          For Each oExtInPt In oExtMod.XPInputPoints
            oPxPin = New xpPointNode(oExtInPt)

            If oExtInPt.PointType = ePortType.ANALOG Then
              oAnaTypeNode.Nodes.Add(oPxPin)
            ElseIf oExtInPt.PointType = ePortType.DIGITAL Then
              oDigTypeNode.Nodes.Add(oPxPin)
            End If

          Next

          For Each oExtOutPt In oExtMod.XPOutputPoints
            oPxPin = New xpPointNode(oExtOutPt)

            If oExtOutPt.PointType = ePortType.ANALOG Then
              oAnaOPTypeNode.Nodes.Add(oPxPin)
            ElseIf oExtOutPt.PointType = ePortType.DIGITAL Then
              oDigOPTypeNode.Nodes.Add(oPxPin)
            End If

          Next

          ' Empty Analog or Digital groups are left out. HW Inputs and HW Outputs are always
          ' added, even when empty.
          If oAnaTypeNode.Nodes.Count <> 0 Then oHWInputsNode.Nodes.Add(oAnaTypeNode)
          If oDigTypeNode.Nodes.Count <> 0 Then oHWInputsNode.Nodes.Add(oDigTypeNode)
          oExtModNode.Nodes.Add(oHWInputsNode)
          If oAnaOPTypeNode.Nodes.Count <> 0 Then oHWOutputsNode.Nodes.Add(oAnaOPTypeNode)
          If oDigOPTypeNode.Nodes.Count <> 0 Then oHWOutputsNode.Nodes.Add(oDigOPTypeNode)
          oExtModNode.Nodes.Add(oHWOutputsNode)

          oIosNode.Nodes.Add(oExtModNode)

        Next

        extIOsNode.Nodes.Add(oIosNode)
      End If

    Next

  End Sub


  ''' <summary>
  ''' Uses the same grouping for the device's own HWPorts, each wrapped in an HWPortNode with its
  ''' default icons. When HWPorts is Nothing, the result is empty HW Inputs and HW Outputs nodes.
  ''' </summary>
  Private Sub pCreateHWPorts(ByVal device As Device, ByVal hwNode As TreeNode)
    Dim oHWInputsNode As TreeNode
    Dim oHWOutputsNode As TreeNode
    Dim oAnaTypeNode As TreeNode
    Dim oDigTypeNode As TreeNode
    Dim oAnaOPTypeNode As TreeNode
    Dim oDigOPTypeNode As TreeNode
    Dim oPort As HWPort
    Dim oPortNode As HWPortNode

    oHWInputsNode = New TreeNode(HW_INPUTs_NODE_NAME, 17, 17)
    oAnaTypeNode = New TreeNode(ANALOGs_NODE_NAME, 21, 21)
    oDigTypeNode = New TreeNode(DIGITALs_NODE_NAME, 22, 22)
    oHWOutputsNode = New TreeNode(HW_OUTPUTs_NODE_NAME, 18, 18)
    oAnaOPTypeNode = New TreeNode(ANALOGs_NODE_NAME, 21, 21)
    oDigOPTypeNode = New TreeNode(DIGITALs_NODE_NAME, 22, 22)

    If Not device.HWPorts Is Nothing Then

      For Each oPort In device.HWPorts
        oPortNode = New HWPortNode(oPort)

        ' Direction and channel type together choose one of four groups. A port that matches none
        ' of them gets a node that is never attached.
        If oPort.Direction = eDirection.INPUT AndAlso oPort.Type = JALBERIO.Common.Devices.eChannelType.Analog Then
          oAnaTypeNode.Nodes.Add(oPortNode)
        ElseIf CType(oPort, HWPort).Direction = eDirection.INPUT AndAlso oPort.Type = JALBERIO.Common.Devices.eChannelType.Digital Then
          oDigTypeNode.Nodes.Add(oPortNode)
        ElseIf oPort.Direction = eDirection.OUTPUT AndAlso oPort.Type = JALBERIO.Common.Devices.eChannelType.Analog Then
          oAnaOPTypeNode.Nodes.Add(oPortNode)
        ElseIf oPort.Direction = eDirection.OUTPUT AndAlso oPort.Type = JALBERIO.Common.Devices.eChannelType.Digital Then
          oDigOPTypeNode.Nodes.Add(oPortNode)
        End If
      Next
    End If

    If oAnaTypeNode.Nodes.Count <> 0 Then oHWInputsNode.Nodes.Add(oAnaTypeNode)
    If oDigTypeNode.Nodes.Count <> 0 Then oHWInputsNode.Nodes.Add(oDigTypeNode)
    hwNode.Nodes.Add(oHWInputsNode)
    If oAnaOPTypeNode.Nodes.Count <> 0 Then oHWOutputsNode.Nodes.Add(oAnaOPTypeNode)
    If oDigOPTypeNode.Nodes.Count <> 0 Then oHWOutputsNode.Nodes.Add(oDigOPTypeNode)
    hwNode.Nodes.Add(oHWOutputsNode)

  End Sub


  ''' <summary>
  ''' Must run on a node built by one of the constructors with a matching name; any other Text does
  ''' nothing. For "Device Hardware" it connects the four port groups. For "Extended Hardware" it
  ''' connects every group under each XTXP module.
  ''' </summary>
  Public Sub DrawConnection(ByVal deviceApplication As DeviceApplication)
    Dim oItems As TreeNode
    Dim oAnaItemsNode As TreeNode
    Dim oDigItemsNode As TreeNode
    Dim oXTXPItemsNode As TreeNode
    Dim oDeviceApp As AppObject

    Const InitialIndex As Integer = 0

    If Me.Text = HW_PROFILE_NAME Then
      ' HW Inputs and HW Outputs always exist in the port layout. A missing Analog or Digital
      ' group comes back as Nothing, and pPortConnection skips it.
      oItems = pGetNode(Me, HW_INPUTs_NODE_NAME)

      oAnaItemsNode = pGetNode(oItems, ANALOGs_NODE_NAME)
      pPortConnection(oAnaItemsNode, deviceApplication)

      oDigItemsNode = pGetNode(oItems, DIGITALs_NODE_NAME)
      pPortConnection(oDigItemsNode, deviceApplication)

      oItems = pGetNode(Me, HW_OUTPUTs_NODE_NAME)

      oAnaItemsNode = pGetNode(oItems, ANALOGs_NODE_NAME)
      pPortConnection(oAnaItemsNode, deviceApplication)

      oDigItemsNode = pGetNode(oItems, DIGITALs_NODE_NAME)
      pPortConnection(oDigItemsNode, deviceApplication)
    ElseIf Me.Text = HW_EXTENDED_IOS Then

      For Each oDeviceApp In deviceApplication.AppObjects
        If TypeOf oDeviceApp Is XTXPObject Then
          ' The XTXP object's node is found by the UserName text the constructor gave it.
          oXTXPItemsNode = pGetNode(Me, oDeviceApp.UserName)

          ' Module nodes are reached by index, matching one child per ExpModules entry. For
          ' example, with 3 modules iCount runs from 0 to 2.
          For iCount As Integer = InitialIndex To CType(oDeviceApp, XTXPObject).ExpModules.Count - 1

            oItems = oXTXPItemsNode.Nodes(iCount)

            oItems = pGetNode(oItems, HW_INPUTs_NODE_NAME)

            oAnaItemsNode = pGetNode(oItems, ANALOGs_NODE_NAME)
            pPointConnection(oAnaItemsNode, deviceApplication)

            oDigItemsNode = pGetNode(oItems, DIGITALs_NODE_NAME)
            pPointConnection(oDigItemsNode, deviceApplication)

            ' The module node is read again by index because oItems now holds its HW Inputs child.
            oItems = pGetNode(oXTXPItemsNode.Nodes(iCount), HW_OUTPUTs_NODE_NAME)

            oAnaItemsNode = pGetNode(oItems, ANALOGs_NODE_NAME)
            pPointConnection(oAnaItemsNode, deviceApplication)

            oDigItemsNode = pGetNode(oItems, DIGITALs_NODE_NAME)
            pPointConnection(oDigItemsNode, deviceApplication)
          Next
        End If
      Next
    End If
  End Sub
  ''' <summary>
  ''' For each HWPortNode, this scans all of the application's software ports. It does nothing when
  ''' the group is Nothing.
  ''' </summary>
  Private Sub pPortConnection(ByVal ItemsNode As TreeNode, ByVal deviceApplication As DeviceApplication)
    Dim aPortName() As String
    Dim sPortName As String
    Dim iNbrOfHWports As Integer
    Dim oHWPortNode As HWPortNode
    Dim sPortSeparator As Char = "\"

    If Not ItemsNode Is Nothing Then
      For Each oHWPortNode In ItemsNode.Nodes

        Dim oPort As SWPort

        For Each oPort In deviceApplication.Ports

          sPortName = oPort.Key
          ' The key is split on backslashes, and the first two characters of the last segment
          ' decide the port kind. A last segment shorter than two characters makes Substring
          ' throw.
          aPortName = sPortName.Split(sPortSeparator)
          iNbrOfHWports = aPortName.Length - 1

          ' Only keys whose last segment does not start with "Px" count as main ports. For
          ' example, a key ending in "\Px3" is left to pPointConnection.
          If aPortName(iNbrOfHWports).Substring(0, 2) <> "Px" Then
            ' A port matches on channel number, direction and type. Each match replaces the linked
            ' software port, so the last match wins, but hardware objects are attached for every
            ' match.
            If oPort.NumChannel = oHWPortNode.HWPort.NumChannel And oPort.Direction = oHWPortNode.HWPort.Direction And oPort.Type = oHWPortNode.HWPort.Type Then

              oHWPortNode.SetSWPort(oPort)
              pAttachObjects(oPort, oHWPortNode, deviceApplication.AppObjects)
            End If
          End If
        Next
        ' The icon is refreshed once after the full scan, from whichever software port was linked
        ' last, if any.
        oHWPortNode.RefreshIcon()
      Next
    End If
  End Sub

  ''' <summary>
  ''' Works like pPortConnection but for expansion points. Only ports whose last key segment starts
  ''' with "Px" count, and no hardware objects are attached.
  ''' </summary>
  Private Sub pPointConnection(ByVal ItemsNode As TreeNode, ByVal deviceApplication As DeviceApplication)
    Dim iNbrOfPorts As Integer
    Dim sPortSeparator As Char = "\"
    Dim oPxPortNode As xpPointNode
    Dim aPortName() As String
    Dim iNbrOfHWports As Integer
    Dim sPortName As String

    ' This cast and Count run before the Nothing check on ItemsNode, so the application's device
    ' must be a Device with a non-Nothing HWPorts.
    iNbrOfPorts = CType(deviceApplication.Device, Device).HWPorts.Count

    If Not ItemsNode Is Nothing Then
      For Each oPxPortNode In ItemsNode.Nodes

        For Each oPort As SWPort In deviceApplication.Ports

          sPortName = oPort.Key
          aPortName = sPortName.Split(sPortSeparator)
          iNbrOfHWports = aPortName.Length - 1

          If aPortName(iNbrOfHWports).Substring(0, 2) = "Px" Then

            ' NumChannel is compared with the point's AppIndex rather than with a channel number,
            ' and the port type is compared with PointType.
            If oPort.NumChannel = oPxPortNode.XPPoint.AppIndex And oPort.Direction = oPxPortNode.XPPoint.Direction And oPort.Type = oPxPortNode.XPPoint.PointType Then
              oPxPortNode.SetSWPort(oPort)
            End If
          End If
        Next
        oPxPortNode.RefreshIcon()
      Next
    End If
  End Sub

  ''' <summary>
  ''' Adds a child node for each hardware object channel that matches the port's channel, direction
  ''' and supported signal. It recurses into macro objects, so nested hardware objects are found
  ''' too.
  ''' </summary>
  Private Sub pAttachObjects(ByVal swPort As SWPort, ByVal portNode As HWPortNode, oObjs As AppObjects)
    ' This check is false only when portNode is Nothing, and then nothing is attached.
    If TypeOf portNode Is HWPortNode Then
      Dim hwObj As HWObject
      Dim obj As AppObject
      For Each obj In oObjs
        If TypeOf obj Is HWObject Then
          hwObj = CType(obj, HWObject)
          Dim numChannel As Short() = hwObj.ChannelNumbers
          ' An object that lists the port's channel twice adds two child nodes.
          For i As Integer = 0 To numChannel.Length - 1
            If swPort.NumChannel = numChannel(i) And swPort.Direction = hwObj.Direction And swPort.Type = hwObj.SupportedSignal Then
              ' Each match appends the object's icon to the shared image list and points the new
              ' child at that last index. For example, a count of 51 after the add gives index 50.
              UIManager.ImageList().Images.Add(obj.ObjIcon)
              portNode.Nodes.Add(New TreeNode(obj.UserName, UIManager.ImageList().Images.Count - 1, UIManager.ImageList().Images.Count - 1))
            End If
          Next
        ElseIf TypeOf obj Is MacroObject Then
          pAttachObjects(swPort, portNode, CType(obj, MacroObject).AppObjects)
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Searches only direct children, by exact Text. The first match wins, and Nothing is returned
  ''' when there is no match.
  ''' </summary>
  Private Function pGetNode(ByVal searchedNode As TreeNode, ByVal name As String) As TreeNode
    Dim treeNode As TreeNode
    For Each treeNode In searchedNode.Nodes
      If name = treeNode.Text Then
        Return (treeNode)
      End If
    Next
    Return Nothing
  End Function

End Class
