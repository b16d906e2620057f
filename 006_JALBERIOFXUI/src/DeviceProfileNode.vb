' Builds and maintains the tree for a device profile. The constructor creates three category nodes
' and fills them with variable and configuration nodes from the profile, with field nodes under
' struct types. DrawConnections later finds those categories by their text through pGetNode,
' refreshes each item's icon and hands connected items to FXTreeConnectionManager. The category
' texts in the constants link building to lookup, so the category nodes must stay direct children
' of this node with their text unchanged.
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles
Imports System.Windows.Forms
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Common.Tree

Public Class DeviceProfileNode
    Inherits System.Windows.Forms.TreeNode
    Private Const DEV_PROF_NODE_NAME As String = "Device Profile"
    ''' <summary>
    ''' These texts serve both as labels and as lookup keys for pGetNode; a category whose text
    ''' differs is skipped when drawing connections.
    ''' </summary>
    Private Const DEV_NVIs_NODE_NAME As String = "Volatile Inputs"
    Private Const DEV_NVOs_NODE_NAME As String = "Volatile Outputs"
    Private Const DEV_CPs_NODE_NAME As String = "Permanent Inputs"


    Private moDeviceProfile As DeviceProfile

    Public Sub New(ByVal devProfile As DeviceProfile)
        MyBase.New()
        MyBase.Text = DEV_PROF_NODE_NAME
        MyBase.ImageIndex = 0
        MyBase.SelectedImageIndex = 0
        moDeviceProfile = devProfile
        pCreateDeviceProfile(moDeviceProfile, Me)

    End Sub

    Public Sub New(ByVal devProfile As DeviceProfile, ByVal name As String)
        MyBase.New()
        MyBase.Text = name
        MyBase.ImageIndex = 0
        MyBase.SelectedImageIndex = 0
        moDeviceProfile = devProfile
        pCreateDeviceProfile(moDeviceProfile, Me)

    End Sub

    Public ReadOnly Property DeviceProfile() As DeviceProfile
        Get
            Return moDeviceProfile
        End Get
    End Property

    ''' <summary>
    ''' Runs input variables, output variables, then configuration properties; the direction passed
    ''' for configuration properties is not read.
    ''' </summary>
    Public Sub DrawConnections(ByVal connectMode As eConnectMode)
        'draw connections if any of the DeviceNVs is connected.

        pConnectItems(eVarType.NV, JALBERIO.Common.Items.eDirection.Input, connectMode)
        pConnectItems(eVarType.NV, JALBERIO.Common.Items.eDirection.Output, connectMode)
        pConnectItems(eVarType.CP, JALBERIO.Common.Items.eDirection.Input, connectMode)


    End Sub

    Private Sub pConnectItems(ByVal varType As eVarType, ByVal dir As JALBERIO.Common.Items.eDirection, ByVal mode As eConnectMode)

        ' Each child of the category node is cast to DeviceCPNode, so that category must hold only
        ' such nodes.
        If (varType = eVarType.CP) Then
            Dim cpsNode As TreeNode

            cpsNode = pGetNode(DEV_CPs_NODE_NAME)

            If (Not (cpsNode Is Nothing)) Then
                For Each cpNode As DeviceCPNode In cpsNode.Nodes
                    Dim objCP As DeviceCP
                    Dim objCPtarget As ISource
                    Dim objCPsource As ITarget

                    ' Each property node gets its icon refreshed from its current state before any
                    ' connection is drawn.
                    cpNode.RefreshIcon()


                    objCP = cpNode.DeviceCP
                    ' Internal mode hands an internally connected property to ConnectTargets as an
                    ' ISource. External mode hands an externally connected one to ConnectSource as
                    ' an ITarget. Any other mode only refreshes icons.
                    If (mode = eConnectMode.eInternal) Then
                        If (objCP.InternalConnected) Then
                            objCPtarget = CType(objCP, ISource)
                            FXTreeConnectionManager.ConnectTargets(objCPtarget, cpNode)
                        End If
                    ElseIf (mode = eConnectMode.eExternal) Then
                        If (objCP.ExternalConnected) Then
                            objCPsource = cpNode.DeviceCP
                            FXTreeConnectionManager.ConnectSource(objCPsource, cpNode)
                        End If
                    Else

                    End If
                Next

            End If
        Else
            ' Variables ignore the mode: only InternalConnected is checked, inputs go to
            ' ConnectTargets as ISource and outputs go to ConnectSource as ITarget.
            If (dir = JALBERIO.Common.Items.eDirection.Input) Then

                Dim nviNode As TreeNode

                nviNode = pGetNode(DEV_NVIs_NODE_NAME)

                If (Not (nviNode Is Nothing)) Then
                    For Each nviItemNode As DeviceNVnode In nviNode.Nodes
                        Dim objNVI As DeviceNV
                        Dim objNVItarget As ISource

                        nviItemNode.RefreshIcon()

                        objNVI = nviItemNode.DeviceNV
                        objNVItarget = CType(objNVI, ISource)
                        If (objNVI.InternalConnected) Then
                            FXTreeConnectionManager.ConnectTargets(objNVItarget, nviItemNode)
                        End If
                    Next
                End If
            ElseIf (dir = JALBERIO.Common.Items.eDirection.Output) Then
                Dim nvoNode As TreeNode

                nvoNode = pGetNode(DEV_NVOs_NODE_NAME)

                If (Not (nvoNode Is Nothing)) Then
                    For Each nvoItemNode As DeviceNVnode In nvoNode.Nodes
                        Dim objNVO As DeviceNV
                        Dim objNVOsource As ITarget

                        nvoItemNode.RefreshIcon()

                        objNVO = nvoItemNode.DeviceNV
                        objNVOsource = CType(objNVO, ITarget)
                        If (objNVO.InternalConnected) Then
                            FXTreeConnectionManager.ConnectSource(objNVOsource, nvoItemNode)
                        End If
                    Next

                End If
            End If
            End If
        End Sub

    Public Sub HideConnection()
    End Sub

    ''' <summary>
    ''' Category nodes are created as inputs, outputs, properties but attached as inputs,
    ''' properties, outputs, which sets their display order. Their image pairs are 9, 10 and 11.
    ''' </summary>
    Private Sub pCreateDeviceProfile(ByVal devProfile As DeviceProfile, ByVal profileNode As TreeNode)

        Dim tnNvisNode As New TreeNode(DEV_NVIs_NODE_NAME, 9, 9)
        Dim tnNvosNode As New TreeNode(DEV_NVOs_NODE_NAME, 10, 10)
        Dim tnCpsNode As New TreeNode(DEV_CPs_NODE_NAME, 11, 11)


        With profileNode
            .Nodes.Add(tnNvisNode)
            .Nodes.Add(tnCpsNode)
            .Nodes.Add(tnNvosNode)

        End With

        ' A Nothing profile leaves three empty categories.
        If (devProfile Is Nothing) Then

        Else

            For Each nv As JALBERIO.FX.Profiles.DeviceNV In devProfile.NVs

                Dim deviceNVNode As New DeviceNVnode(nv)

                ' Struct-typed variables get field children for every struct type; no kPressure
                ' check is made here, unlike for properties below.
                If (TypeOf nv.Type Is JALBERIO.Common.Types.StructType) Then
                    Dim objFieldItem As JALBERIO.Common.Items.IFieldItem

                    For Each objFieldItem In CType(nv, JALBERIO.Common.Items.StructItem).Fields
                        deviceNVNode.Nodes.Add(pAddFieldNode(objFieldItem))
                    Next
                End If

                ' A variable with any other direction gets a node that is never added to the tree.
                If (nv.Direction = JALBERIO.Common.Items.eDirection.Input) Then
                    tnNvisNode.Nodes.Add(deviceNVNode)
                ElseIf (nv.Direction = JALBERIO.Common.Items.eDirection.Output) Then
                    tnNvosNode.Nodes.Add(deviceNVNode)
                End If

            Next

            For Each cp As DeviceCP In devProfile.CPs

                Dim deviceCPNode As New DeviceCPNode(cp)

                If (TypeOf cp.Type Is JALBERIO.Common.Types.StructType) Then

                    ' Struct properties of the kPressure special type are shown without field
                    ' children.
                    If Not (JALBERIO.Common.Types.SNVTTypeBuilder.GetSpecialType(cp.Type) = JALBERIO.Common.Types.eSpecialType.kPressure) Then
                        Dim objFieldItem As JALBERIO.Common.Items.IFieldItem

                        For Each objFieldItem In CType(cp, JALBERIO.Common.Items.StructItem).Fields
                            deviceCPNode.Nodes.Add(pAddFieldNode(objFieldItem))
                        Next
                    End If
                End If


                tnCpsNode.Nodes.Add(deviceCPNode)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Same recursive field builder as in BaseItemNode: each struct-typed field gets its own fields
    ''' as children, to any depth.
    ''' </summary>
    Private Function pAddFieldNode(ByVal field As JALBERIO.Common.Items.IFieldItem) As FieldItemNode
        Dim objFN As New FieldItemNode(field)

        If (TypeOf field.Type Is JALBERIO.Common.Types.StructType) Then
            Dim objSI As JALBERIO.Common.Items.IStructItem = CType(field, JALBERIO.Common.Items.IStructItem)
            Dim objFI As JALBERIO.Common.Items.IFieldItem

            For Each objFI In objSI.Fields
                objFN.Nodes.Add(pAddFieldNode(objFI))
            Next
        End If

        Return objFN
    End Function

    ''' <summary>
    ''' Scans only direct children and returns the first whose text equals the name, or Nothing,
    ''' which callers treat as nothing to connect.
    ''' </summary>
    Private Function pGetNode(ByVal name As String) As TreeNode

        For Each objNode As TreeNode In Me.Nodes
            If (name = objNode.Text) Then
                Return objNode
            End If
        Next

        Return Nothing

    End Function

End Class
