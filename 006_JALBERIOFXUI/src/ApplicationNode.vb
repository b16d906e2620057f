' Base tree node for an application, labelled with the given name, that fills itself with child
' nodes. CreateDeviceApplication adds one node per native or macro object of a device application.
' AttachDeviceProfile and AttachHardwareProfile build a profile node from the given profile or
' device and add its children directly under this node, leaving the built wrapper node itself out
' of the tree.
Imports JALBERIO.FX.Applications
Imports System.Windows.Forms
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Objects

Public MustInherit Class ApplicationNode
    Inherits TreeNode

    Public Sub New(ByVal applicationName As String)
        MyBase.Text = applicationName
    End Sub

    Public Overridable Sub CreateDeviceApplication(ByVal deviceApplication As DeviceApplication, ByVal applicationNode As TreeNode)
        ' A Nothing object list leaves the node without object children, and objects that are
        ' neither NativeObject nor MacroObject are skipped.
        If Not (deviceApplication.AppObjects Is Nothing) Then
            For Each appObj As AppObject In deviceApplication.AppObjects
                If TypeOf appObj Is NativeObject Then
                    ' The object's icon goes into the shared image list before the node for it is
                    ' built.
                    UIManager.ImageList().Images.Add(appObj.ObjIcon)

                    Dim objNode As New NativeObjNode(CType(appObj, NativeObject))

                    objNode.SetUserName(appObj.UserName)
                    objNode.DrawConnection()

                    applicationNode.Nodes.Add(objNode)
                ElseIf TypeOf appObj Is MacroObject Then
                    Dim spMacroNode As MacroNode = New MacroNode(CType(appObj, MacroObject))
                    spMacroNode.DrawConnection()
                    applicationNode.Nodes.Add(spMacroNode)
                End If
            Next
        End If
    End Sub

    Public Sub AttachDeviceProfile(ByVal DeviceProfile As JALBERIO.FX.Profiles.DeviceProfile)

        Dim obProfileNode As New DeviceProfileNode(DeviceProfile)

        For Each obItem As TreeNode In obProfileNode.Nodes
            Me.Nodes.Add(obItem)

        Next

    End Sub

    Public Sub AttachHardwareProfile(ByVal device As Device)
        Dim oHwProfileNode As New HWProfileNode(device, Nothing)

        For Each oHWItem As TreeNode In oHwProfileNode.Nodes
            Me.Nodes.Add(oHWItem)

        Next
    End Sub

End Class
