' Builds a tree branch that mirrors a network application. The constructor starts building at
' once: pCreateApplication makes one child per device application and passes each one to the
' overridable CreateDeviceApplication. That method adds the profile's variables through
' pCreateDeviceProfile and the application objects through pCreateAppObjs. pCreateAppObjs calls
' itself for macro objects, so nested macros become nested nodes. Whether the application has a
' network profile decides which variables are shown.
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Devices

Public Class TrendsApplicationNode
    Inherits ApplicationNode
    Private Const TRENDS_APP_NAME As String = "Application"

    Private moApplication As FX.Applications.Application

    Public Sub New(ByVal application As FX.Applications.Application)
        MyBase.New(TRENDS_APP_NAME)
        moApplication = application
        ImageIndex = UI.ImageIndex.PROFILE_NODE
        SelectedImageIndex = UI.ImageIndex.PROFILE_NODE
        ' moApplication must be set before this call, because building reads its
        ' DeviceApplications straight away. Because the building starts in the constructor, an
        ' override of CreateDeviceApplication runs before the fields of a derived class are
        ' initialised.
        Call pCreateApplication(Me)
    End Sub

    Public Overrides Sub CreateDeviceApplication(ByVal deviceApplication As DeviceApplication, ByVal applicationNode As TreeNode)
        Dim profile As DeviceProfile
        Dim appObjs As FX.Objects.AppObjects

        profile = deviceApplication.Profile
        appObjs = deviceApplication.AppObjects

        ' Profile variables are added before objects, so in each device node the variable nodes
        ' come first.
        pCreateDeviceProfile(applicationNode, profile)
        pCreateAppObjs(applicationNode, appObjs)

    End Sub

    Public ReadOnly Property NetworkApplication() As FX.Applications.Application
        Get
            Return moApplication
        End Get
    End Property

#Region " PRIVATE METHODs "

    Private Sub pCreateApplication(ByVal applicationNode As TreeNode)

        For Each devApp As DeviceApplication In moApplication.DeviceApplications
            Dim deviceApplicationNode As New FXDeviceApplicationNode(devApp)
            CreateDeviceApplication(devApp, deviceApplicationNode)
            ' The device node is filled before it is attached to this node.
            Nodes.Add(deviceApplicationNode)
        Next

    End Sub

    Private Sub pCreateDeviceProfile(ByVal applicationNode As TreeNode, ByVal devProfile As DeviceProfile)
        If devProfile Is Nothing Then
            ' A device application without a profile gets no variable nodes, but its objects are
            ' still added.
            Return
        End If

        Dim nvNode As DeviceNVnode

        ' Standalone case: every typed variable is shown, with the input or output icon chosen by
        ' its direction. Network case: only inputs that are connected externally are shown, and
        ' outputs never are.
        If moApplication.NetworkProfile Is Nothing Then
            ' Standalone Application
            For Each nv As DeviceNV In devProfile.NVs

                ' Variables whose Type is Nothing are skipped.
                If Not nv.Type Is Nothing Then
                    If nv.Direction = Types.eDirection.eDirInput Then
                        nvNode = New DeviceNVnode(nv, UI.ImageIndex.INPUT_NODE)
                    Else
                        nvNode = New DeviceNVnode(nv, UI.ImageIndex.OUTPUT_NODE)
                    End If

                    applicationNode.Nodes.Add(nvNode)
                End If
            Next
        Else
            ' Network Application:
            For Each nv As DeviceNV In devProfile.NVs
                If nv.Direction = Types.eDirection.eDirInput Then
                    If nv.ExternalConnected Then
                        Dim tgt As ITarget = nv
                        Dim src As ISource = tgt.Source

                        ' An input whose source is a NetworkItem is left out, so only inputs fed
                        ' from some other kind of source appear.
                        If Not TypeOf src Is NetworkItem Then
                            ' No Point displaying the NV if it's only connected to a network variable
                            ' or a binding in the NP
                            nvNode = New DeviceNVnode(nv, UI.ImageIndex.INPUT_NODE)
                            applicationNode.Nodes.Add(nvNode)
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    Private Sub pCreateAppObjs(ByVal applicationNode As TreeNode, ByVal appObjs As AppObjects)
        If appObjs Is Nothing Then
            Return
        End If

        Dim macroNode As BaseMacroNode
        Dim appObjNode As BaseObjNode
        Dim macroObj As MacroObject

        ' Objects that are neither NativeObject nor MacroObject are skipped without a node.
        For Each appObj As AppObject In appObjs
            If TypeOf appObj Is NativeObject Then
                ' The icon is appended to the shared image list every time a native object is
                ' built, after the fixed ImageIndex entries.
                UIManager.ImageList.Images.Add(CType(appObj, NativeObject).ObjIcon)
                appObjNode = New BaseObjNode(CType(appObj, NativeObject))
                appObjNode.SetUserName(appObj.UserName)
                Call pAttachDisplayableOutputs(appObjNode)
                applicationNode.Nodes.Add(appObjNode)
            ElseIf TypeOf appObj Is MacroObject Then
                macroObj = CType(appObj, MacroObject)
                macroNode = New BaseMacroNode(macroObj)
                applicationNode.Nodes.Add(macroNode)
                ' The macro node becomes the parent for its own objects. A macro with no object
                ' collection returns at the Nothing check.
                Call pCreateAppObjs(macroNode, macroObj.AppObjects)
            End If
        Next
    End Sub

    Private Sub pAttachDisplayableOutputs(ByVal nativeObjNode As BaseObjNode)
        Dim outNode As OutputNode
        Dim outputs As FX.Objects.Outputs = nativeObjNode.NativeObject.Outputs

        ' A native object without an output collection keeps no child nodes.
        If outputs Is Nothing Then Return

        For Each outPut As FX.Objects.Output In outputs
            ' Only outputs marked Displayable get a child node.
            If outPut.Displayable Then
                outNode = New OutputNode(outPut)
                nativeObjNode.Nodes.Add(outNode)
            End If
        Next
    End Sub

#End Region

End Class
