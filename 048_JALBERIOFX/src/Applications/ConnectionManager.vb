' Links sources to targets by setting both ends: the source's Targets gets the target, and the
' target's Source points back. One Build overload reads a list of connection nodes, each with
' Source and Target children holding Type, Index and SubIndex. It resolves each end among network
' profile items or device application profile items by numeric type code. The other overload walks
' a device profile's NVs and CPs and matches them by name under I_AppObject/InReferences or
' OutReferences. It then delegates object-to-object links to Objects.Connector.
Imports JALBERIO.FX.Profiles
Imports System.Xml
Imports JALBERIO.FX.Objects
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Applications

''' <summary>
''' Class responsible of creating connections between network and device items.
''' </summary>
Public Class ConnectionManager
    Implements IConnectionManager

#Region " Constants... "

    Private Const XML_ELEM_OBJ_INTERFACE As String = "I_AppObject"
    Private Const XML_ELEM_OBJ_INPS As String = "InReferences"
    Private Const XML_ELEM_OBJ_OUTS As String = "OutReferences"
    Private Const XML_ELEM_FIELDS As String = "Fields"

    Private Const XML_ELEM_CONN_SOURCE As String = "Source"
    Private Const XML_ELEM_CONN_TARGET As String = "Target"
    Private Const XML_ELEM_CONN_ITEM_TYPE As String = "Type"
    Private Const XML_ELEM_CONN_ITEM_INDEX As String = "Index"
    Private Const XML_ELEM_CONN_ITEM_SUBINDEX As String = "SubIndex"

    ''' <summary>
    ''' Connection item type codes. 2 and 3 select network NVs and CPs, 7 selects a device input,
    ''' and 8 a device output. Any other code leaves that end unresolved.
    ''' </summary>
    Private Const NV_ID As Short = 2
    Private Const CP_ID As Short = 3
    Private Const OBJ_INP_ID As Short = 7
    Private Const OBJ_OUT_ID As Short = 8

#End Region

#Region " Variables... "

    ''' <summary>
    ''' Passed on to Connector when building output sources and object-to-object links.
    ''' </summary>
    Private moTypeBuilder As Types.TypeBuilderEx

#End Region

#Region " Constructors... "

    Public Sub New(ByVal typeBuilder As Types.TypeBuilderEx)
        moTypeBuilder = typeBuilder
    End Sub

#End Region

#Region " Methods... "

    ''' <summary>
    ''' Each child of el is one connection. A source may be a network NV or CP, or a device output.
    ''' A target may only be a network NV or a device input. Example: Source Type 8, Index 1,
    ''' SubIndex 3 resolves to the output NV at position 3 in the second device application's
    ''' profile. Target Type 2, Index 5 resolves to the network NV whose Index is 5.
    ''' </summary>
    Public Sub Build(ByVal netProfile As NetworkProfile, ByVal devApps As DeviceApplications, ByVal el As XmlElement) Implements IConnectionManager.Build

        Dim xmlSource, xmlTarget As XmlNode
        Dim src As JALBERIO.Common.Items.ISource = Nothing
        Dim trg As JALBERIO.Common.Items.ITarget = Nothing
        Dim infoNode As XmlNode
        Dim tipo, idx, subIdx As Short

        If Not (el Is Nothing) Then

            For Each infoNode In el.ChildNodes

                ' Reset for every node, so an unresolved end cannot reuse the previous
                ' connection's item.
                src = Nothing
                trg = Nothing

                'arma el source
                xmlSource = infoNode.SelectSingleNode(XML_ELEM_CONN_SOURCE)
                ' Type, Index and SubIndex must each be present with text that converts to Short,
                ' or the conversion throws and stops the whole build.
                tipo = CType(xmlSource.SelectSingleNode(XML_ELEM_CONN_ITEM_TYPE).FirstChild.Value, Short)
                idx = CType(xmlSource.SelectSingleNode(XML_ELEM_CONN_ITEM_INDEX).FirstChild.Value, Short)
                subIdx = CType(xmlSource.SelectSingleNode(XML_ELEM_CONN_ITEM_SUBINDEX).FirstChild.Value, Short)

                ' A network source is cast to ISource, so the NetworkItem found must implement it.
                If tipo = NV_ID Or tipo = CP_ID Then 'Networ Connection
                    src = CType(pGetNetworkItem(netProfile, tipo, idx, subIdx), JALBERIO.Common.Items.ISource)
                ElseIf tipo = OBJ_OUT_ID Then 'OutputObject
                    src = pGetDeviceItem(devApps, tipo, idx, subIdx)
                End If

                'arma el target
                xmlTarget = infoNode.SelectSingleNode(XML_ELEM_CONN_TARGET)
                tipo = CType(xmlTarget.SelectSingleNode(XML_ELEM_CONN_ITEM_TYPE).FirstChild.Value, Short)
                idx = CType(xmlTarget.SelectSingleNode(XML_ELEM_CONN_ITEM_INDEX).FirstChild.Value, Short)
                subIdx = CType(xmlTarget.SelectSingleNode(XML_ELEM_CONN_ITEM_SUBINDEX).FirstChild.Value, Short)

                If tipo = NV_ID Then 'Networ Connection
                    trg = CType(pGetNetworkItem(netProfile, tipo, idx, subIdx), JALBERIO.Common.Items.ITarget)
                ElseIf tipo = OBJ_INP_ID Then 'Input object 
                    trg = pGetDeviceItem(devApps, tipo, idx, subIdx)
                End If

                ' A connection is linked only when both ends resolved. Otherwise it is skipped
                ' without error.
                If (src IsNot Nothing) And (trg IsNot Nothing) Then

                    src.Targets.Add(trg)
                    trg.Source = src

                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Input NVs and all CPs become targets, and their fields are also connected. Output NVs become
    ''' sources. When profile is Nothing, this per-item step is skipped.
    ''' Objects.Connector.ConnectObjects then links object outputs to object inputs in every case.
    ''' </summary>
    Public Sub Build(ByVal profile As DeviceProfile, ByVal objs As AppObjects, ByVal el As XmlElement)

        Dim connNode, itemNode As XmlNode
        Dim nv As DeviceNV
        Dim cp As DeviceCP
        Dim strPath As String

        If (profile IsNot Nothing) Then

            'Connects Profile NVs with app objects
            For Each nv In profile.NVs

                If nv.Direction = eDirection.Input Then
                    strPath = XML_ELEM_OBJ_INTERFACE + "/" + XML_ELEM_OBJ_INPS
                    ' itemNode is Nothing when no element matches the NV name. pConnectFields then
                    ' does nothing.
                    itemNode = el.SelectSingleNode(strPath + "/" + nv.Name)
                    JALBERIO.FX.Objects.Connector.AddTargets(nv, itemNode, objs)
                    pConnectFields(nv, itemNode, objs)
                ElseIf nv.Direction = eDirection.Output Then
                    strPath = XML_ELEM_OBJ_INTERFACE + "/" + XML_ELEM_OBJ_OUTS
                    itemNode = el.SelectSingleNode(strPath + "/" + nv.Name)
                    Objects.Connector.AddSource(nv, itemNode, objs, moTypeBuilder)
                End If

            Next

            'Connects Profile CPs with app objects
            For Each cp In profile.CPs
                strPath = XML_ELEM_OBJ_INTERFACE + "/" + XML_ELEM_OBJ_INPS
                itemNode = el.SelectSingleNode(strPath + "/" + cp.Name)
                JALBERIO.FX.Objects.Connector.AddTargets(cp, itemNode, objs)
                pConnectFields(cp, itemNode, objs)
            Next

        End If

        ' Connects Object Outputs with Inputs
        Objects.Connector.ConnectObjects(objs, el, moTypeBuilder)

    End Sub

    ''' <summary>
    ''' For each field of the item, looks up Fields/&lt;field name&gt; under the item's node and
    ''' adds its targets. It does nothing when the item has no fields or its node was not found.
    ''' </summary>
    Private Sub pConnectFields(ByVal devItem As DeviceItem, ByVal itemNode As XmlNode, ByVal objs As AppObjects)

        Dim fieldNode As XmlNode
        Dim oBaseItem As BaseItem

        If Not (devItem.Fields Is Nothing) AndAlso Not (itemNode Is Nothing) Then
            For Each oBaseItem In devItem.Fields

                fieldNode = itemNode.SelectSingleNode(XML_ELEM_FIELDS + "/" + oBaseItem.Name)
                JALBERIO.FX.Objects.Connector.AddTargets(oBaseItem, fieldNode, objs)

            Next
        End If

    End Sub


    ''' <summary>
    ''' Finds the first NV (type 2) or CP (type 3) in the network profile whose Index equals index.
    ''' subIndex plays no part here. Any other type, or no match, gives Nothing.
    ''' </summary>
    Private Function pGetNetworkItem(ByVal netProfile As NetworkProfile, ByVal type As Short, ByVal index As Short, ByVal subIndex As Short) As NetworkItem

        Dim oNv As NetworkNV
        Dim oCp As NetworkCP

        If type = NV_ID Then

            For Each oNv In netProfile.NVs
                If oNv.Index = index Then
                    Return oNv
                End If
            Next

            Return Nothing

        ElseIf type = CP_ID Then

            For Each oCp In netProfile.CPs
                If oCp.Index = index Then
                    Return oCp
                End If
            Next

            Return Nothing

        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' index picks the device application by its position in the collection. subIndex then picks
    ''' the profile item by PositionIndex, with direction set by the type code: 8 means output,
    ''' anything else means input.
    ''' </summary>
    Private Function pGetDeviceItem(ByVal devApps As DeviceApplications, ByVal type As Short, ByVal index As Short, ByVal subIndex As Short) As DeviceItem

        Dim oProfile As DeviceProfile = Nothing
        Dim direction As eDirection = eDirection.Input
        Dim i As Short
        Dim oApp As DeviceApplication
        Dim oNv As DeviceNV
        Dim oCp As DeviceCP

        If type = OBJ_OUT_ID Then
            direction = eDirection.Output
        End If

        ' The counter walks the collection in order. An index past the end leaves oProfile as
        ' Nothing, and the result is Nothing.
        i = 0
        For Each oApp In devApps
            If i = index Then
                oProfile = oApp.Profile
                Exit For
            End If
            i += 1S
        Next

        If Not (oProfile Is Nothing) Then

            For Each oNv In oProfile.NVs

                ' The first NV with both matching direction and position wins.
                If direction = oNv.Direction Then
                    If oNv.PositionIndex = subIndex Then
                        Return oNv
                    End If
                End If

            Next

            ' CPs are searched only for inputs, and only after no input NV matched the position.
            If direction = eDirection.Input Then

                For Each oCp In oProfile.CPs
                    If oCp.PositionIndex = subIndex Then
                        Return oCp
                    End If
                Next

            End If

        End If

        Return Nothing

    End Function

#End Region

End Class

End Namespace
