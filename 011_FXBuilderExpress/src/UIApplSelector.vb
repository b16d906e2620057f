' Presents a modal dialog for choosing an application category, template and skin, and records the
' choice as names. Launch gets the categories from the inherited Build and shows the nested
' FrmNew. It listens to the form's events: CategorySelected, TemplateSelected and SkinSelected
' each copy a name into a field that the properties expose after the dialog closes. FrmNew builds
' all of its controls in code and lists one side bar panel per category, with one button per
' template. It shows the clicked template's preview and skins, and enables OK only once a skin is
' selected.
Imports DevComponents.DotNetBar
Imports System.ComponentModel
Imports System.Resources
Imports System.IO

Public Class UIApplSelector
    Inherits ApplSelector

    ''' <summary>
    ''' New form for application selection
    ''' </summary>
    ''' <remarks>the form shows the available Templates and skins to be operated on</remarks>
    Private Class FrmNew
        Inherits Form

#Region "Constants"

        Private Const FRM_NEW_ICON As String = "FrmNewIcon"
        Private Const DEFAULT_TEMPLATE_ICON As String = "DefaultTemplateIcon"
        Private Const DEFAULT_SKIN_ICON As String = "DefaultSkinIcon"
        Private Const DEFAULT_PREVIEW As String = "DefaultPreview"
        Private Const PNL_PIC_TITLE As String = "Application Preview"

        ''' <summary>
        ''' Positions of the default template and skin icons in the shared image list. They hold
        ''' because pLoadDefaultIcon adds the template icon first and the skin icon second.
        ''' </summary>
        Private Const DEFAULT_TEMPLATE_ICON_INDEX As Integer = 0
        Private Const DEFAULT_SKIN_ICON_INDEX As Integer = 1

#End Region

        Private WithEvents moTemplsBar As SideBar
        Private WithEvents moBtnOk As Button
        Private WithEvents moBtnCancel As Button
        Private WithEvents moBtnSpecs As Button
        Private WithEvents moLstSkin As ListView
        Private moPnlPicTitle As PanelEx
        Private moPicTemplate As PictureBox

        ''' <summary>
        ''' The current selection: the template is set when a template button is clicked, and the
        ''' skin by pSetApplSkin. Both stay Nothing until then.
        ''' </summary>
        Private moApplTemplate As ApplTemplate
        Private moApplSkin As ApplSkin

#Region "Events"

        ''' <summary>
        ''' Handled by the enclosing UIApplSelector, which copies the names it needs. The OK button
        ''' raises SkinSelected before TemplateSelected.
        ''' </summary>
        Public Event TemplateSelected(ByVal template As ApplTemplate)

        Public Event SkinSelected(ByVal skin As ApplSkin)

        Public Event CategorySelected(ByVal category As ApplCategory)

#End Region
        
        ''' <summary>
        ''' Layout must come first, because pFillUpTemplatesBar adds panels to moTemplsBar and icons
        ''' to the list view's image list, and both are created in pLayoutForm.
        ''' </summary>
        Public Sub New(ByVal oApplCategories As ApplCategories)
            pLayoutForm()
            pFillUpTemplatesBar(oApplCategories)
        End Sub

        Private Sub FrmNew_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
            ' Nothing is selected yet, so neither OK nor Show specs can act.
            pEnableButtons(False, False)
        End Sub

        Private Sub moBtnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles moBtnCancel.Click
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        ''' <summary>
        ''' OK is enabled only after a skin has been chosen, so both events carry the current
        ''' selection. The DialogResult set here is what the Result property later reads.
        ''' </summary>
        Private Sub moBtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles moBtnOk.Click

            RaiseEvent SkinSelected(moApplSkin)
            RaiseEvent TemplateSelected(moApplTemplate)

            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        Private Sub moBtnSpecs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles moBtnSpecs.Click
            ' Show specs is enabled only after a template button is clicked, so moApplTemplate is
            ' set by the time this runs.
            moApplTemplate.LaunchSpec()
        End Sub

        ''' <summary>
        ''' The sender is the clicked side bar item itself. A ButtonItem stands for a template and a
        ''' SideBarPanelItem for a category, and pFillUpTemplatesBar stored the matching object in
        ''' each item's Tag.
        ''' </summary>
        Private Sub moTemplsBar_ItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles moTemplsBar.ItemClick

            Dim oItem As BaseItem
            Dim imgList As ImageList
            Dim oListItem As ListViewItem
            Dim oApplSkin As ApplSkin

            ' Skin icons go into the same image list as the template icons. Entries are only ever
            ' appended, so earlier indexes stay valid.
            imgList = moLstSkin.LargeImageList
            oItem = DirectCast(sender, BaseItem)

            If TypeOf oItem Is ButtonItem Then

                moApplTemplate = DirectCast(DirectCast(oItem, ButtonItem).Tag, ApplTemplate)
                moPnlPicTitle.Text = String.Format("{0}{1}{2}", PNL_PIC_TITLE, ": ", moApplTemplate.Name)
                pLoadTemplatePicture(moApplTemplate)
                moLstSkin.Items.Clear()

                ' A new template voids any earlier skin choice, so OK stays disabled until a skin
                ' of this template is selected.
                pEnableButtons(False, True)

                'add each skin to listview component
                If moApplTemplate.ApplSkins IsNot Nothing AndAlso moApplTemplate.ApplSkins.Count <> 0 Then
                    For Each oApplSkin In moApplTemplate.ApplSkins
                        oListItem = moLstSkin.Items.Add(oApplSkin.Name)
                        oListItem.Tag = oApplSkin

                        ' For a list holding the two defaults and one earlier icon, the new icon
                        ' lands at index 3, which is Count - 1 after the Add.
                        If oApplSkin.GetIcon() IsNot Nothing Then
                            imgList.Images.Add(oApplSkin.GetIcon())
                            oListItem.ImageIndex = imgList.Images.Count - 1
                        Else
                            ' Index 1 is the default skin icon.
                            oListItem.ImageIndex = 1
                        End If
                    Next
                    moLstSkin.Select()
                    ' Selecting the first skin fires SelectedIndexChanged, which picks that skin
                    ' and enables OK. A template that has skins is therefore immediately
                    ' confirmable.
                    moLstSkin.Items(0).Selected = True
                End If


            ElseIf TypeOf oItem Is SideBarPanelItem Then
                ' A category click only reports the category. Both buttons stay disabled until a
                ' template in it is clicked.
                pEnableButtons(False, False)
                RaiseEvent CategorySelected(DirectCast(oItem.Tag, ApplCategory))
            End If
        End Sub

        Private Sub moLstSkin_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles moLstSkin.MouseUp
            Dim oItem As ListViewItem

            ' Covers clicks on an item that is already selected, which raise no
            ' SelectedIndexChanged. Clicks on empty space find no item and are ignored.
            oItem = moLstSkin.GetItemAt(e.X, e.Y)
            If oItem IsNot Nothing Then
                pSetApplSkin(oItem)
            End If

        End Sub

        Private Sub moLstSkin_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles moLstSkin.SelectedIndexChanged

            ' The event also fires when the selection is cleared, for example by Items.Clear, so
            ' an empty selection is skipped.
            If moLstSkin.SelectedItems.Count <> 0 Then
                pSetApplSkin(moLstSkin.SelectedItems(0))
            End If

        End Sub

        Private Sub pSetApplSkin(ByVal item As ListViewItem)
            ' The Tag was set to the skin object when the item was added, so the cast recovers the
            ' skin without a lookup by name.
            moApplSkin = DirectCast(item.Tag, ApplSkin)
            pEnableButtons(True, True)
        End Sub

        Private Sub pEnableButtons(ByVal btnOK As Boolean, ByVal btnSpecs As Boolean)
            Me.moBtnOk.Enabled = btnOK
            Me.moBtnSpecs.Enabled = btnSpecs
        End Sub

        ''' <summary>
        ''' Positions are absolute pixels for a fixed 657 by 575 form. The side bar takes the left
        ''' 208 pixels and every other panel starts at x 210, with the preview above the skin list
        ''' and the buttons along the bottom.
        ''' </summary>
        Private Sub pLayoutForm()

            Dim oImgList As ImageList
            Dim oPnlPicFrame As PanelEx
            Dim oPnlSkinFrame As PanelEx
            Dim oPnlPluginFrame As PanelEx

            oPnlPicFrame = New PanelEx()
            oPnlSkinFrame = New PanelEx()
            oPnlPluginFrame = New PanelEx()
            oImgList = New ImageList()

            moPnlPicTitle = New PanelEx
            moTemplsBar = New SideBar()
            moLstSkin = New ListView()
            oImgList = pCreateImageList()

            With moTemplsBar
                .Appearance = DevComponents.DotNetBar.eSideBarAppearance.Traditional
                .BorderStyle = DevComponents.DotNetBar.eBorderType.Etched
                .Dock = System.Windows.Forms.DockStyle.Left
                .Location = New System.Drawing.Point(0, 0)
                .Size = New System.Drawing.Size(208, 23)
                .Style = eDotNetBarStyle.Office2003
            End With

            With moPnlPicTitle
                .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                .ApplyLabelStyle()
                .BorderStyle = BorderStyle.FixedSingle
                .Style.BackColor1.ColorSchemePart = eColorSchemePart.BarBackground
                .Style.BackColor2.ColorSchemePart = eColorSchemePart.BarBackground2
                .Location = New System.Drawing.Point(210, 2)
                .Size = New System.Drawing.Size(436, 23)
                .Text = PNL_PIC_TITLE
            End With

            With oPnlPicFrame
                .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                .ApplyPanelStyle()
                .BackColor = Color.White
                .Location = New System.Drawing.Point(210, 27)
                .Size = New System.Drawing.Size(436, 298)
                .Style.Border = eBorderType.Sunken
            End With

            ' The preview fills its frame and is stretched to fit it, so images of any size show
            ' whole but may be distorted.
            moPicTemplate = New PictureBox()
            With moPicTemplate
                .Dock = DockStyle.Fill
                .BorderStyle = BorderStyle.FixedSingle
                .Location = New System.Drawing.Point(5, 9)
                .Size = New System.Drawing.Size(425, 283)
                .SizeMode = PictureBoxSizeMode.StretchImage
            End With

            With oPnlSkinFrame
                .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
                .ApplyLabelStyle()
                .BorderStyle = BorderStyle.FixedSingle
                .Style.BackColor1.ColorSchemePart = eColorSchemePart.BarBackground
                .Style.BackColor2.ColorSchemePart = eColorSchemePart.BarBackground2
                .Location = New System.Drawing.Point(210, 327)
                .Size = New System.Drawing.Size(436, 23)
                .Text = "Available PlugIns"
            End With

            With oPnlPluginFrame
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                .ApplyPanelStyle()
                .Location = New System.Drawing.Point(210, 352)
                .Size = New System.Drawing.Size(436, 150)
                .Style.Border = eBorderType.Sunken
                .Style.BackColor1.ColorSchemePart = eColorSchemePart.BarBackground
                .Style.BackColor2.ColorSchemePart = eColorSchemePart.BarBackground2
            End With

            With moLstSkin
                .Activation = ItemActivation.OneClick
                .BorderStyle = BorderStyle.FixedSingle
                .Dock = DockStyle.Fill
                .GridLines = True
                ' This image list holds the two default icons. pFillUpTemplatesBar and the
                ' template click handler also read it, for template button images and skin icons.
                .LargeImageList = oImgList
                .Scrollable = True
                .View = View.LargeIcon
            End With

            moBtnOk = New Button()
            With moBtnOk
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
                .Text = "OK"
                .Location = New System.Drawing.Point(475, 512)
                .Size = New System.Drawing.Size(80, 23)
            End With

            moBtnCancel = New Button()
            With moBtnCancel
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right
                .Text = "Cancel"
                .Location = New System.Drawing.Point(565, 512)
                .Size = New System.Drawing.Size(80, 23)
            End With

            moBtnSpecs = New Button()
            With moBtnSpecs
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
                .Text = "Show specs"
                .Location = New System.Drawing.Point(210, 512)
                .Size = New System.Drawing.Size(80, 23)
            End With

            With Me
                ' Enter and Escape map to OK and Cancel. The fixed border, the equal minimum size
                ' and the hidden maximize box keep the absolute layout from being resized.
                .AcceptButton = Me.moBtnOk
                .CancelButton = Me.moBtnCancel
                .FormBorderStyle = FormBorderStyle.FixedSingle
                .Icon = pGetFormIcon()
                .MinimumSize = New Size(657, 575)
                .MaximizeBox = False
                .Size = New Size(657, 575)
                .StartPosition = FormStartPosition.CenterParent
                .Text = "Select an application"
                .SizeGripStyle = Windows.Forms.SizeGripStyle.Hide
            End With

            oPnlPicFrame.Controls.Add(moPicTemplate)
            oPnlPluginFrame.Controls.Add(moLstSkin)
            Me.Controls.AddRange(New Control() {Me.moTemplsBar, Me.moPnlPicTitle, oPnlSkinFrame, oPnlPluginFrame, oPnlPicFrame, moBtnOk, moBtnCancel, moBtnSpecs})
        End Sub

        ''' <summary>
        ''' Each category becomes a side bar panel and each of its templates a button inside that
        ''' panel. The Tags carry the objects so the click handler can recover them.
        ''' </summary>
        Private Sub pFillUpTemplatesBar(ByVal oApplCategories As ApplCategories)

            Dim oApplCategory As ApplCategory
            Dim oApplTemplate As ApplTemplate
            Dim oSideBarPanelItem As SideBarPanelItem
            Dim oButtonItem As ButtonItem
            Dim imgList As ImageList

            imgList = moLstSkin.LargeImageList

            For Each oApplCategory In oApplCategories
                oSideBarPanelItem = pAddPanelItem(oApplCategory.Name)
                oSideBarPanelItem.Tag = oApplCategory

                For Each oApplTemplate In oApplCategory.ApplTemplates
                    oButtonItem = pAddButtonItem(oApplTemplate.Name, oSideBarPanelItem)
                    oButtonItem.Tag = oApplTemplate

                    ' A template without its own icon gets image 0, the default template icon.
                    If oApplTemplate.GetIcon() IsNot Nothing Then
                        imgList.Images.Add(oApplTemplate.GetIcon())
                        oButtonItem.Image = imgList.Images(imgList.Images.Count - 1)
                    Else
                        oButtonItem.Image = imgList.Images(0)
                    End If

                Next
            Next


        End Sub

        Private Function pAddButtonItem(ByVal text As String, ByVal panelItem As SideBarPanelItem) As ButtonItem

            Dim oBtn As ButtonItem

            oBtn = New ButtonItem()
            With oBtn
                .ButtonStyle = eButtonStyle.ImageAndText
                .ImagePosition = eImagePosition.Top
                .Text = text
            End With

            ' The button appears inside the given category panel; the caller sets its Tag and
            ' image.
            panelItem.SubItems.Add(oBtn)

            Return oBtn

        End Function


        Private Function pAddPanelItem(ByVal text As String) As SideBarPanelItem

            Dim oSideBarPanelItem As SideBarPanelItem

            oSideBarPanelItem = New SideBarPanelItem()
            With oSideBarPanelItem
                .EnableScrollButtons = True
                .BackgroundStyle.BackColor1.ColorSchemePart = eColorSchemePart.BarBackground
                .BackgroundStyle.BackColor2.ColorSchemePart = eColorSchemePart.BarBackground2
                .Size = New System.Drawing.Size(272, 174)
                .Style = eDotNetBarStyle.Office2003
                .Text = text
            End With

            With moTemplsBar
                ' Panels appear in the side bar in the order the categories are enumerated.
                .Panels.Add(oSideBarPanelItem)
            End With

            Return oSideBarPanelItem

        End Function

        Private Function pCreateImageList() As ImageList

            Dim oImageList As ImageList

            oImageList = New ImageList()
            With oImageList
                ' All icons are scaled to 32 by 32. The two defaults loaded here occupy indexes 0
                ' and 1.
                .ImageSize = New System.Drawing.Size(32, 32)
                .ColorDepth = ColorDepth.Depth32Bit
            End With

            pLoadDefaultIcon(oImageList)

            Return oImageList

        End Function

        Private Function pGetFormIcon() As Icon
            Dim rm As ResourceManager

            ' Each resource helper opens the DefaultIcon resources embedded in this assembly and
            ' casts the named object. GetObject gives Nothing for a name it cannot find.
            rm = New ResourceManager("FXBuilderExpress.DefaultIcon", System.Reflection.Assembly.GetExecutingAssembly)
            Return CType(rm.GetObject(FRM_NEW_ICON), Icon)

        End Function

        Private Function pGetDefaultPreviewIcon() As Image
            Dim rm As ResourceManager

            rm = New ResourceManager("FXBuilderExpress.DefaultIcon", System.Reflection.Assembly.GetExecutingAssembly)
            Return CType(rm.GetObject(DEFAULT_PREVIEW), Image)

        End Function

        Private Sub pLoadDefaultIcon(ByVal imgList As ImageList)
            Dim img As Image
            Dim rm As ResourceManager

            rm = New ResourceManager("FXBuilderExpress.DefaultIcon", System.Reflection.Assembly.GetExecutingAssembly)
            img = CType(rm.GetObject(DEFAULT_TEMPLATE_ICON), Image)
            imgList.Images.Add(img)

            img = CType(rm.GetObject(DEFAULT_SKIN_ICON), Image)
            imgList.Images.Add(img)
        End Sub

        Private Sub pLoadTemplatePicture(ByVal template As ApplTemplate)

            ' A template without a preview image of its own shows the default preview from
            ' resources.
            If template.GetImage() IsNot Nothing Then
                moPicTemplate.Image = template.GetImage()
            Else
                moPicTemplate.Image = pGetDefaultPreviewIcon()
            End If

        End Sub

    End Class

    ''' <summary>
    ''' WithEvents ties the handlers below to whichever form is current, and each Launch replaces
    ''' that form with a new one.
    ''' </summary>
    Private WithEvents moFrmNew As FrmNew
    ''' <summary>
    ''' Names filled by the event handlers. A cancelled dialog raises no template or skin events, so
    ''' those two keep any values from an earlier Launch.
    ''' </summary>
    Private msAptName As String
    Private msSkcName As String
    Private msCategoryName As String

#Region "Constructor"

    ''' <summary>
    ''' The path goes unchanged to ApplSelector, whose Build supplies the categories.
    ''' </summary>
    Public Sub New(ByVal path As String)
        MyBase.New(path)
    End Sub

#End Region

#Region "Public properties"

    Public Sub Launch()
        Dim oAplcats As ApplCategories

        ' The first category is the default, so CategoryName has a value even if the user never
        ' clicks a category panel. An empty result leaves the previous name in place.
        oAplcats = Build()

        If oAplcats.Count > 0 Then
            msCategoryName = oAplcats(0).Name
        End If

        ' Only the latest form is kept; the previous one is disposed before it is replaced.
        If moFrmNew IsNot Nothing Then
            moFrmNew.Dispose()
        End If
        moFrmNew = New FrmNew(oAplcats)
        ' ShowDialog blocks until the form closes, so the event handlers have run by the time
        ' Launch returns.
        moFrmNew.ShowDialog()

    End Sub


    Private Sub moFrmNew_CategorySelected(ByVal category As ApplCategory) Handles moFrmNew.CategorySelected
        msCategoryName = category.Name
    End Sub

    Private Sub moFrmNew_TemplateSelected(ByVal template As ApplTemplate) Handles moFrmNew.TemplateSelected
        msAptName = template.Name
    End Sub

    Private Sub moFrmNew_SkinSelected(ByVal skin As ApplSkin) Handles moFrmNew.SkinSelected
        msSkcName = skin.Name
    End Sub


#End Region

#Region "Properties"

    ''' <summary>
    ''' Reads the last form's DialogResult: OK only through the OK button, and Cancel through the
    ''' Cancel button or by closing the window. Launch must have run first, since moFrmNew is
    ''' Nothing before that.
    ''' </summary>
    Public ReadOnly Property Result() As DialogResult
        Get
            Return moFrmNew.DialogResult
        End Get
    End Property

    ''' <summary>
    ''' Changes only when a category panel item is clicked, not when a template in another category
    ''' is clicked.
    ''' </summary>
    Public ReadOnly Property CategoryName() As String
        Get
            Return msCategoryName
        End Get
    End Property

    Public ReadOnly Property TemplateName() As String
        Get
            Return msAptName
        End Get
    End Property

    Public ReadOnly Property SkinName() As String
        Get
            Return msSkcName
        End Get
    End Property

#End Region
End Class
