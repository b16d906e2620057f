' Supplies the tree icon list and the detail views for the configuration tree. UIManager loads 46
' icons from embedded resources once, in its shared constructor, and hands out that one ImageList.
' Each ObjItemViewManager subclass fills the ListView given to its constructor with label and
' value rows for the object behind a selected tree node. Its ShowDetail casts the node to the node
' class it expects, clears the rows, adds new ones and returns the same ListView.
' FXTreeConnectionManager adds child nodes to a tree node that name the items connected to it as
' targets or as source.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Resources
Imports System.Reflection

Imports JALBERIO.Common.Objects
Imports JALBERIO.Common.Items

Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Common
Imports JALBERIO.Common.Types


Public Class UIManager

  ' THIS MANAGER IS RESPONSIBLE FOR THE APPLICATION TREEIEW IMAGES
  Private Shared moImgTreeIcos As ImageList

  ' <summary>
  ' SHARED CONSTRUCTOR
  ' </summary>
  Shared Sub New()

    ' The shared constructor runs once, before any shared member is first used, so ImageList
    ' always returns a filled list. The base name must match the embedded resource name, otherwise
    ' GetObject throws MissingManifestResourceException.
    Dim lResMan As New ResourceManager("JALBERIO.FX.UI.UI_Icon", Assembly.GetExecutingAssembly())

    moImgTreeIcos = New ImageList()
    Call pLoadIcon(lResMan, moImgTreeIcos)

  End Sub

  ' <summary>
  ' THIS FUNCTION RETURN AN IMAGE LIST WITH ALL THE ICONS
  ' </summary>
  Public Shared Function ImageList() As ImageList

    Return moImgTreeIcos

  End Function

  ' <summary>
  ' THIS FUNCTION READS THE ICONS FROM THE LOCAL RESX FILE AND ADD THEM  
  ' TO THE LOCAL IMAGELIST OBJECT
  ' </summary>
  ' <param name="oResMan">Resource manager object</param>
  ' <param name="ImgTreeIcos">ImageList containing the images loaded</param>
  Private Shared Sub pLoadIcon(ByVal oResMan As ResourceManager, ByVal ImgTreeIcos As ImageList)

    Dim img As Image

    ' The loop is inclusive, giving 46 images: Ico1 lands at index 0 and Ico46 at 45, so a node
    ' ImageIndex of n shows resource Ico(n+1), for example 23 shows Ico24.
    For iIdx As Integer = 1 To 46
      img = oResMan.GetObject(String.Format("{0}{1}", "Ico", CStr(iIdx)))
      ImgTreeIcos.Images.Add(img)
    Next

  End Sub

End Class

Public MustInherit Class ObjItemViewManager
  ''' <summary>
  ''' Both fields refer to the ListView passed in; the item collection is built with moList as
  ''' owner, so Clear, Add and Insert on moItems change the rows of moList itself.
  ''' </summary>
  Protected moList As ListView
  Protected moItems As ListView.ListViewItemCollection

  ''' <summary>
  ''' Implementations cast node with CType, so a node of another class raises InvalidCastException.
  ''' </summary>
  Public MustOverride Function ShowDetail(ByVal node As TreeNode) As ListView

  Public Sub New(ByVal lv As ListView)
    moList = lv
    moItems = New ListView.ListViewItemCollection(moList)
  End Sub

  ''' <summary>
  ''' Each row has the label in the first column and the value as a subitem in the second.
  ''' Subclasses call this first and then insert their extra row at a fixed index, which relies on
  ''' the row order here: Name 0, Description 1, Category 2, Software ID 3.
  ''' </summary>
  Protected Sub pShowDetail(ByVal appObject As AppObject)

    Dim item As ListViewItem

    moItems.Clear()

    item = moItems.Add("Name:")
    item.SubItems.Add(appObject.Name)

    item = moItems.Add("Description:")
    item.SubItems.Add(appObject.Description)

    item = moItems.Add("Category:")
    item.SubItems.Add(appObject.Category)

    item = moItems.Add("Software ID:")
    item.SubItems.Add(appObject.SwID)
    ' The four dimension rows appear only when FWDimension is set, so the list has either four or
    ' eight rows at this point.
    If Not appObject.FWDimension Is Nothing Then
      item = moItems.Add("CDB dimension:")
      item.SubItems.Add(CStr(appObject.FWDimension.CDB))
      item = moItems.Add("DDB dimension:")
      item.SubItems.Add(CStr(appObject.FWDimension.DDB))
      item = moItems.Add("SDB dimension:")
      item.SubItems.Add(CStr(appObject.FWDimension.SDB))
      item = moItems.Add("SHDB dimension:")
      item.SubItems.Add(CStr(appObject.FWDimension.ShDB))
    End If
  End Sub

End Class

Public Class NativeItemViewManager : Inherits ObjItemViewManager

  Public Sub New(ByVal lv As ListView)
    MyBase.New(lv)
  End Sub

  Public Overrides Function ShowDetail(ByVal node As TreeNode) As ListView

    Dim oNative As NativeObject = CType(node, FXNativeObjectNode).NativeObject
    Dim item As ListViewItem

    MyBase.pShowDetail(oNative)

    ' Index 3 places Firmware ID after Category and pushes Software ID down to index 4.
    item = moItems.Insert(3, "Firmware ID:")
    item.SubItems.Add(CStr(oNative.FwID))

    Return moList
  End Function


End Class

Public Class MacroItemViewManager : Inherits ObjItemViewManager

  Public Sub New(ByVal lv As ListView)
    MyBase.New(lv)
  End Sub

  Public Overrides Function ShowDetail(ByVal node As TreeNode) As ListView

    Dim oMacro As MacroObject = CType(node, MacroNode).MacroObj
    Dim item As ListViewItem

    MyBase.pShowDetail(oMacro)  ' INVOKE BASE METHOD

    ' Index 2 places User Name after Description, ahead of Category and Software ID.
    item = moItems.Insert(2, "User Name:")
    item.SubItems.Add(oMacro.UserName)

    Return moList

  End Function
End Class

Public Class InputItemViewManager : Inherits ObjItemViewManager

  Public Sub New(ByVal lv As ListView)
    MyBase.New(lv)
  End Sub

  Public Overrides Function ShowDetail(ByVal node As TreeNode) As ListView

    Dim oInput As Input = CType(node, FXInputNode).Input
    Dim Item As ListViewItem

    moItems.Clear()

    Item = moItems.Add("Name:")
    Item.SubItems.Add(oInput.Name)

    Item = moItems.Add("Mandatory:")
    Item.SubItems.Add(oInput.Mandatory.ToString)

    Item = moItems.Add("Visible:")
    Item.SubItems.Add(oInput.IsVisible.ToString)

    ' Firmware Info.
    If Not oInput.FWInfo Is Nothing Then
      Item = moItems.Add("Is Extended:")
      Item.SubItems.Add(oInput.IsExtended.ToString)

      Item = moItems.Add("Database type:")
      Item.SubItems.Add(oInput.FWInfo.Type.ToString)

      Item = moItems.Add("Database Position:")
      Item.SubItems.Add(oInput.FWInfo.Position.ToString)

      Item = moItems.Add("Size:")
      Item.SubItems.Add(oInput.FWInfo.Size.ToString)
    End If

    Item = moItems.Add("Compatible List:")
    Item.SubItems.Add(oInput.CompatibleList.ToString)

    Return moList

  End Function

End Class

Public Class OutputItemViewManager : Inherits ObjItemViewManager

  Public Sub New(ByVal lv As ListView)
    MyBase.New(lv)
  End Sub

  Public Overrides Function ShowDetail(ByVal node As TreeNode) As ListView

    Dim oOutput As Output = CType(node, FXOutputNode).Output
    Dim item As ListViewItem

    moItems.Clear()

    item = moItems.Add("Name:")
    item.SubItems.Add(oOutput.Name)

    item = moItems.Add("Type:")
    item.SubItems.Add(oOutput.TypeID)

    item = moItems.Add("Visible:")
    item.SubItems.Add(oOutput.IsVisible.ToString)

    item = moItems.Add("Is Internal:")
    item.SubItems.Add(oOutput.Internal.ToString)

    item = moItems.Add("Display Writable:")
    item.SubItems.Add(oOutput.DisplayWritable.ToString)

    ' Firmware Info.
    If Not oOutput.FWInfo Is Nothing Then
      item = moItems.Add("Database type:")
      item.SubItems.Add(oOutput.FWInfo.Type.ToString)

      item = moItems.Add("Database Position:")
      item.SubItems.Add(oOutput.FWInfo.Position.ToString)

      item = moItems.Add("Size:")
      item.SubItems.Add(oOutput.FWInfo.Size.ToString)

    End If

    Return moList

  End Function

End Class

Public Class AttributeItemViewManager : Inherits ObjItemViewManager

  Public Sub New(ByVal lv As ListView)
    MyBase.New(lv)
  End Sub

  Public Overrides Function ShowDetail(ByVal node As TreeNode) As ListView

    Dim oAttribute As Attribute = CType(node, FXAttributeNode).Attribute
    Dim item As ListViewItem

    moItems.Clear()

    item = moItems.Add("Name:")
    item.SubItems.Add(oAttribute.Name)

    item = moItems.Add("Visible:")
    item.SubItems.Add(oAttribute.IsVisible.ToString)


    ' Firmware Info.
    If Not oAttribute.FWInfo Is Nothing Then
      item = moItems.Add("Database type:")
      item.SubItems.Add(oAttribute.FWInfo.Type.ToString)

      item = moItems.Add("Database Position:")
      item.SubItems.Add(oAttribute.FWInfo.Position.ToString)

      item = moItems.Add("Size:")
      item.SubItems.Add(oAttribute.FWInfo.Size.ToString)
    End If

    ' Attribute
    pAttributeSubDetails(oAttribute)

    If Not oAttribute.Value Is Nothing Then
      item = moItems.Add("Value:")
      item.SubItems.Add(oAttribute.Value.ToString)

    End If

    Return moList
  End Function

  Private Sub pAttributeSubDetails(ByVal attribute As Attribute)

    Dim behAttr As BehaviorAttribute
    Dim HwAttr As HWAttribute = Nothing
    Dim uaAttr As UnitDependentAttribute
    Dim staAttr As StandardAttribute

    Dim item As ListViewItem
    ' Both rows are inserted before the type test, so they exist for every attribute; one matching
    ' none of the four types keeps them without a value column.
    Dim itemType As ListViewItem = moItems.Insert(1, "Type:")
    Dim itemCategory As ListViewItem = moItems.Insert(2, "Category:")

    ' Checks run in this order and the first match wins, so an attribute matching more than one
    ' type gets the earlier branch.
    If TypeOf attribute Is UnitDependentAttribute Then

      ' Shows the type as name and ID, for example name Speed and ID 5 give "Speed [5]".
      itemType.SubItems.Add(String.Format("{0}{1}{2}{3}", attribute.Type.Name, " [", attribute.Type.ID, "]"))
      itemCategory.SubItems.Add("Unit dependent attribute")

      uaAttr = CType(attribute, UnitDependentAttribute)
      item = moItems.Add("Default Value")
      item.SubItems.Add(uaAttr.DefaultValue.ToString)

    ElseIf TypeOf attribute Is BehaviorAttribute Then

      itemType.SubItems.Add(String.Format("{0}{1}{2}{3}", attribute.Type.Name, " [", attribute.Type.ID, "]"))
      itemCategory.SubItems.Add("Behavior attribute")

      behAttr = CType(attribute, BehaviorAttribute)
      item = moItems.Add("Default Value")
      ' For behavior attributes the default shown is the name of the state returned by
      ' CurrentState.
      item.SubItems.Add(behAttr.CurrentState().Name)

    ElseIf TypeOf attribute Is StandardAttribute Then
      itemType.SubItems.Add(String.Format("{0}{1}{2}{3}", attribute.Type.Name, " [", attribute.Type.ID, "]"))
      itemCategory.SubItems.Add("Standard attribute")

      staAttr = CType(attribute, StandardAttribute)

      item = moItems.Add("Min Value")
      item.SubItems.Add(staAttr.Min.ToString)

      item = moItems.Add("Max Value")
      item.SubItems.Add(staAttr.Max.ToString)

      item = moItems.Add("Default Value")
      ' The Default Value row is always added; its value column stays empty when DefaultValue is
      ' Nothing.
      If Not staAttr.DefaultValue Is Nothing Then
        item.SubItems.Add(staAttr.DefaultValue.ToString)
      End If
    ElseIf TypeOf attribute Is HWAttribute Then
      ' Hardware attributes show fixed text for type and category and add no value rows.
      itemType.SubItems.Add("Device dependent")
      itemCategory.SubItems.Add("Hardware attribute")
      HwAttr = HwAttr
    End If
  End Sub

End Class

Public Class FielsItemViewManager : Inherits ObjItemViewManager

  Public Sub New(ByVal lv As ListView)
    MyBase.New(lv)
  End Sub

  Public Overrides Function ShowDetail(ByVal node As TreeNode) As ListView

    Dim oField As BaseItem = CType(node, FXFieldNode).Field
    Dim item As ListViewItem

    moItems.Clear()

    item = moItems.Add("Name:")
    item.SubItems.Add(oField.Name)

    item = moItems.Add("Type:")
    item.SubItems.Add(oField.Type.ID.ToString)

    item = moItems.Add("Size:")
    item.SubItems.Add(oField.Type.Length.ToString)

    item = moItems.Add("OffSet:")
    item.SubItems.Add(oField.Offset.ToString)

    ' The Key row is always present and left without a value when Key is Nothing, while the Value
    ' row is omitted entirely in that case.
    item = moItems.Add("Key:")
    If Not oField.Key Is Nothing Then
      item.SubItems.Add(oField.Key.ToString)
    End If

    If Not oField.Value Is Nothing Then
      item = moItems.Add("Value:")
      item.SubItems.Add(oField.Value.ToString)
    End If

    ' Min and Max rows are added only for fields that are standard attributes.
    If TypeOf oField Is StandardAttribute Then
      item = moItems.Add("Min:")
      item.SubItems.Add(CType(oField, StandardAttribute).Min.ToString)
      item = moItems.Add("Max:")
      item.SubItems.Add(CType(oField, StandardAttribute).Max.ToString)
    End If

    Return moList

  End Function

End Class

'<summary>    * Represents the Output tree node.   *</summary>
Public Class OutputNode : Inherits BaseItemNode

  Private moOutput As Output

  ''' <summary>
  ''' Picks the icon the same way as FXOutputNode: 7 for internal outputs, 6 otherwise.
  ''' </summary>
  Public Sub New(ByVal output As Output)
    MyBase.New(output)

    Me.Text = output.Name
    If output.Internal = True Then
      Me.ImageIndex = 7
      Me.SelectedImageIndex = 7
    Else
      Me.ImageIndex = 6
      Me.SelectedImageIndex = 6
    End If

    moOutput = output
  End Sub

  Public Sub New(ByVal output As Output, ByVal imageIndex As Integer)
    MyBase.New(output)

    Me.Text = output.Name
    Me.ImageIndex = imageIndex
    Me.SelectedImageIndex = imageIndex

    moOutput = output
  End Sub

  Public ReadOnly Property Output() As Output
    Get
      Return moOutput
    End Get
  End Property

End Class

Public Class FXTreeConnectionManager

  '<summary>
  '  Adds a tree node for each connected target to the source node.
  '</summary>
  '<param name="src">Contains a source connected object.</param>
  '<param name="sourceNode">Represents the source tree node for which we have to add the connected target node.</param>
  Public Shared Sub ConnectTargets(ByVal src As ISource, ByVal sourceNode As TreeNode)

    Dim oAttribute As Object
    Dim oNode As TreeNode = Nothing

    ' Targets are read as Object, so Name is resolved at run time. Object items are labelled with
    ' the container's UserName, an underscore and the item name; device items use their name only;
    ' any other target gets no node.
    For Each oAttribute In src.Targets
      oNode = Nothing
      If TypeOf oAttribute Is ObjectItem Then

        oNode = New TreeNode(String.Format("{0}{1}{2}", CType(oAttribute, ObjectItem).ContainerObject.UserName, "_", oAttribute.Name), 15, 15)

      ElseIf TypeOf oAttribute Is DeviceItem Then

        oNode = New TreeNode(oAttribute.Name, 15, 15)

      End If

      ' Inserting at index 0 puts each new node above the existing children, so targets A then B
      ' end up as B, A. Icon 15 is Ico16 in the UIManager list.
      If Not oNode Is Nothing Then sourceNode.Nodes.Insert(0, oNode)

    Next

  End Sub

  '<summary>
  ' Adds a tree node for the connected source to the target node.
  '</summary>
  '<param name="target">Contains a target connected object.</param>
  '<param name="targetNode">Represents the target tree node for which we have to add the connected source node.</param>
  Public Shared Sub ConnectSource(ByVal target As ITarget, ByVal targetNode As TreeNode)

    Dim f As BaseItem
    Dim src As ISource
    Dim oNode As TreeNode = Nothing

    src = target.Source
    f = src

    ' The field test comes first, so a source that is a field item is labelled with its parent's
    ' name even if it is also an object item. Assigning to f needs the source to be a BaseItem at
    ' run time.
    If f.IsFieldItem Then

      ' Gives parent name, underscore, field name; for example parent Pump1 and field Speed give
      ' "Pump1_Speed".
      oNode = New TreeNode(String.Format("{0}{1}{2}", CType(target.Source, IFieldItem).Parent.Name, "_", CType(target.Source, IFieldItem).Name), 16, 16)

    ElseIf TypeOf src Is ObjectItem Then

      oNode = New TreeNode(String.Format("{0}{1}{2}", CType(src, ObjectItem).ContainerObject.UserName, "_", CType(src, ObjectItem).Name), 16, 16)

    ElseIf TypeOf target.Source Is DeviceItem Then

      oNode = New TreeNode(CType(src, DeviceItem).Name, 16, 16)

    ElseIf TypeOf target.Source Is NetworkItem Then

      oNode = New TreeNode(CType(src, NetworkItem).Name, 16, 16)

    End If

    ' The source node goes at index 0, above any target nodes already added; source nodes use icon
    ' 16, target nodes 15.
    targetNode.Nodes.Insert(0, oNode)

  End Sub

End Class
