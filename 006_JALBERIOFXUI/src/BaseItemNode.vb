' Base tree node for a device network variable or configuration property, holding the item as a
' plain Object. RefreshIcon picks the node's image from the item's direction, connection state,
' assigned type and mandatory flag. For struct-typed variables it also rebuilds the field child
' nodes, which pAddFieldNode builds recursively.
Imports System.Windows.Forms

Public MustInherit Class BaseItemNode : Inherits TreeNode

    Private moBaseItem As Object

    Public Sub New(ByVal BaseItem As Object)
        moBaseItem = BaseItem
    End Sub
    Public Sub RefreshIcon()

        ' Only DeviceNV and DeviceCP items change the icon; any other item leaves the node
        ' untouched.
        If TypeOf moBaseItem Is JALBERIO.FX.Profiles.DeviceNV Then
            Dim source As JALBERIO.FX.Profiles.DeviceNV = CType(moBaseItem, JALBERIO.FX.Profiles.DeviceNV)

            ' Input icons: connected with a type gives 38 if mandatory, else 12; connected without
            ' a type gives 30; not connected gives 31, whatever the type.
            If (source.Direction = JALBERIO.Common.Items.eDirection.Input) Then
                If (source.IsConnected AndAlso (Not (source.Type) Is Nothing)) Then
                    ' this NV has been assigned SNVT type
                    If (source.IsMandatory) Then
                        Me.ImageIndex = 38
                        Me.SelectedImageIndex = 38

                    Else
                        Me.ImageIndex = 12
                        Me.SelectedImageIndex = 12

                    End If
                Else
                    If (source.IsConnected AndAlso (source.Type Is Nothing)) Then
                        ' this NV is connected, but has no SNVT type assigned yet
                        Me.ImageIndex = 30
                        Me.SelectedImageIndex = 30

                    Else
                        'this NV yet to assign SNVT type and also not connected
                        Me.ImageIndex = 31
                        Me.SelectedImageIndex = 31

                    End If
                End If

            ElseIf (source.Direction = JALBERIO.Common.Items.eDirection.Output) Then
                ' Output icons depend only on the connection: 13 when connected, 36 when not.
                If (source.IsConnected) Then
                    Me.ImageIndex = 13
                    Me.SelectedImageIndex = 13
                Else
                    Me.ImageIndex = 36
                    Me.SelectedImageIndex = 36
                End If
            End If

            If (TypeOf source.Type Is JALBERIO.Common.Types.StructType) Then
                If (Not Nodes Is Nothing) Then
                    Dim bAllDone As Boolean
                    ' Removes one FieldItemNode per pass and then restarts the scan, so no removal
                    ' happens while the collection is being enumerated. It stops after a pass that
                    ' finds none, and other child kinds stay.
                    Do
                        bAllDone = True

                        For Each Node As TreeNode In Nodes
                            If (TypeOf Node Is FieldItemNode) Then
                                Nodes.Remove(Node)
                                bAllDone = False
                                Exit For
                            End If
                        Next

                    Loop While (Not bAllDone)
                End If
                ' Field nodes are re-added only for types that are not the kPressure special type,
                ' and this cast requires the variable to also be a StructItem.
                If (Not (JALBERIO.Common.Types.SNVTTypeBuilder.GetSpecialType(source.Type) = JALBERIO.Common.Types.eSpecialType.kPressure)) Then
                    Dim objFieldItem As JALBERIO.Common.Items.IFieldItem

                    For Each objFieldItem In CType(source, JALBERIO.Common.Items.StructItem).Fields
                        Nodes.Add(pAddFieldNode(objFieldItem))
                    Next
                End If
            End If
        ElseIf TypeOf moBaseItem Is JALBERIO.FX.Profiles.DeviceCP Then
            Dim source As JALBERIO.FX.Profiles.DeviceCP = CType(moBaseItem, JALBERIO.FX.Profiles.DeviceCP)

            ' Configuration properties follow the same rule without a direction split: 39 if
            ' mandatory or 14 otherwise, 32 when connected without a type, 33 in every other case.
            If (source.IsConnected AndAlso (Not (source.Type) Is Nothing)) Then
                If (source.IsMandatory) Then
                    Me.ImageIndex = 39
                    Me.SelectedImageIndex = 39
                Else
                    Me.ImageIndex = 14
                    Me.SelectedImageIndex = 14
                End If
            ElseIf (source.IsConnected AndAlso (source.Type Is Nothing)) Then
                Me.ImageIndex = 32
                Me.SelectedImageIndex = 32
            Else
                Me.ImageIndex = 33
                Me.SelectedImageIndex = 33
            End If

        End If


    End Sub

    ''' <summary>
    ''' Recurses into struct-typed fields, so a field whose struct holds two scalars yields one node
    ''' with two leaf children.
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

    Public ReadOnly Property BaseItem() As Object
        Get
            Return moBaseItem
        End Get
    End Property

End Class
