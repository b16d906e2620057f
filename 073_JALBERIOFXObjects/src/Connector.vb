' Links the inputs, outputs and attributes of application objects while a configuration is read
' from XML. Each link is recorded on both ends: the source adds the target to its Targets, and the
' target receives the source through AddSource. ConnectObjects reads numeric object and item
' positions, while AddTargets and AddSource read text link keys that pGetConnectedNode parses.
' When an Output is linked as a source, its type is built from its TypeID with the supplied
' TypeBuilderEx. GetRootSource and GetOutputSource walk these links backwards.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Xml
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.FX.Commands

Namespace JALBERIO.FX.Objects
    ''' <summary>
    ''' implements Connector 
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Connector

#Region "Data Members"

        Const XML_ELEM_OBJ_CONFIGURATION As String = "I_Configuration"
        Const XML_ELEM_CONNECTIONS As String = "Connections"
        Const XML_ELEM_CONN_SOURCE As String = "Source"
        Const XML_ELEM_CONN_TARGET As String = "Target"
        Const XML_ELEM_CONN_INDEX As String = "Index"
        Const XML_ELEM_CONN_SUBINDEX As String = "SubIndex"
        Const XML_ELEM_REFERS_TO As String = "RefersTo"
        Const XML_ELEM_LINK As String = "Link"
        Const XML_ELEM_LINK_KEY As String = "LinkKey"

    
#End Region ' Data Members

#Region "Constructors"

        ''' <summary>
        ''' Creates the connection based on configuration on file.
        ''' </summary>
        ''' <param name="objs"></param>
        ''' <param name="el"></param>
        ''' <remarks></remarks>
        Public Shared Sub ConnectObjects(ByVal objs As AppObjects, ByVal el As Xml.XmlElement, ByVal typeBuilder As JALBERIO.FX.Types.TypeBuilderEx)
            ' Connections sit under I_Configuration/Connections; with no such element nothing is
            ' connected.
            Dim sPath As String = String.Format("{0}{1}{2}", XML_ELEM_OBJ_CONFIGURATION, "/", XML_ELEM_CONNECTIONS)
            Dim ndConect As Xml.XmlNode = el.SelectSingleNode(sPath)

            If (ndConect IsNot Nothing) Then
                Dim locNode, targetNode, tempNode As XmlNode
                ' Each child needs Source and Target elements, each holding Index and SubIndex.
                ' Index is the object's position in objs, and SubIndex is the output or input
                ' position within that object. A missing element or empty text makes the read
                ' fail.
                For Each tempNode In ndConect.ChildNodes
                    Dim srcItem As ISource
                    Dim trgItem As ITarget
                    Dim nidx As Int16
                    Dim niSubidx As Int16
                    locNode = tempNode.SelectSingleNode(XML_ELEM_CONN_SOURCE)
                    nidx = CShort(locNode.SelectSingleNode(XML_ELEM_CONN_INDEX).FirstChild.Value)
                    niSubidx = CShort(locNode.SelectSingleNode(XML_ELEM_CONN_SUBINDEX).FirstChild.Value)
                    srcItem = CType(pGetConnectedItem(objs, JALBERIO.Common.Items.eDirection.OUTPUT, nidx, niSubidx), ISource)

                    targetNode = tempNode.SelectSingleNode(XML_ELEM_CONN_TARGET)
                    nidx = CShort(targetNode.SelectSingleNode(XML_ELEM_CONN_INDEX).FirstChild.Value)
                    niSubidx = CShort(targetNode.SelectSingleNode(XML_ELEM_CONN_SUBINDEX).FirstChild.Value)
                    trgItem = CType(pGetConnectedItem(objs, JALBERIO.Common.Items.eDirection.Input, nidx, niSubidx), ITarget)

                    ' Both ends are evaluated because And does not short-circuit, and a pair with
                    ' either end Nothing is skipped.
                    If (srcItem IsNot Nothing) And (trgItem IsNot Nothing) Then
                        srcItem.Targets.Add(trgItem)
                        Dim oOutput As Output = CType(srcItem, Output)
                        ' The source must be an Output. Its type is rebuilt from TypeID on every
                        ' connection, even when it already has one.
                        oOutput.Type = typeBuilder.Build(oOutput.TypeID)
                        trgItem.AddSource(srcItem)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' AddTargets method
        ''' </summary> 
        ''' <param name="srcItem"></param>
        ''' <param name="itemNode"></param>
        ''' <param name="objs"></param>
        ''' <remarks></remarks>
        Public Shared Sub AddTargets(ByVal srcItem As ISource, ByVal itemNode As Xml.XmlNode, ByVal objs As AppObjects)
            ' Links srcItem to every item named by a RefersTo/Link/LinkKey under itemNode. Unlike
            ' AddSource, no type is built here, and a key naming no known item gives Nothing as
            ' the target.
            If (itemNode IsNot Nothing) Then
                Dim linkNodes As XmlNodeList = itemNode.SelectNodes(String.Format("{0}/{1}", XML_ELEM_REFERS_TO, XML_ELEM_LINK))
                For Each Node As XmlNode In linkNodes
                    Dim linkKey As String = Node.SelectSingleNode(XML_ELEM_LINK_KEY).FirstChild.Value
                    Dim trgItem As ITarget = CType(pGetConnectedNode(objs, linkKey), ITarget)

                    srcItem.Targets.Add(trgItem)
                    trgItem.AddSource(srcItem)

                Next
            End If
        End Sub

        ''' <summary>
        ''' AddSource method 
        ''' </summary>
        ''' <param name="trgItem"></param>
        ''' <param name="itemNode"></param>
        ''' <param name="objs"></param>
        ''' <param name="typeBuilder"></param>
        ''' <remarks></remarks>
        Public Shared Sub AddSource(ByVal trgItem As ITarget, ByVal itemNode As Xml.XmlNode, ByVal objs As AppObjects, ByVal typeBuilder As JALBERIO.FX.Types.TypeBuilderEx)
            ' Mirror of AddTargets for the input side: every linked key names a source, which must
            ' be an Output.
            If (itemNode IsNot Nothing) Then
                Dim linkNodes As XmlNodeList = itemNode.SelectNodes(String.Format("{0}/{1}", XML_ELEM_REFERS_TO, XML_ELEM_LINK))
                For Each Node As XmlNode In linkNodes
                    Dim linkKey As String = Node.SelectSingleNode(XML_ELEM_LINK_KEY).FirstChild.Value
                    Dim srcItem As ISource = CType(pGetConnectedNode(objs, linkKey), ISource)
                    'gestione tipi
                    Dim oOutput As Output = CType(srcItem, Output)
                    ' A type is built only when still missing, so an Output shared by several
                    ' targets is built once.
                    If oOutput.Type Is Nothing Then
                        oOutput.Type = typeBuilder.Build(oOutput.TypeID)
                    End If
                    trgItem.AddSource(srcItem)
                    srcItem.Targets.Add(trgItem)
                Next
            End If
        End Sub


        ''' <summary>
        ''' GetRootSource method
        ''' </summary>
        ''' <param name="inp"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetRootSource(ByVal inp As Input) As BaseItem
            ' Follows Input-to-Input links backwards until it reaches a source that is not an
            ' Input, and returns that source. An input with no source yields Nothing.
            Dim targetSource As ISource = inp.Source
            'Se la sorgente è un input risalgo a ritroso.
            If TypeOf (targetSource) Is Input Then
                Dim inpSource As Input = CType(targetSource, Input)
                Return GetRootSource(inpSource)
            Else
                Return CType(targetSource, BaseItem)
            End If
        End Function

        ''' <summary>
        ''' 'GetOutputSource method
        ''' </summary>
        ''' <param name="item"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetOutputSource(ByVal item As ITarget) As Output
            ' For an Output that is a struct field, the root output is used to find the owning
            ' object. If that object is native, the output itself (not the root) is returned. If
            ' it is a macro, the search continues from the root output's source; any other owner
            ' kind gives Nothing.
            If TypeOf item Is Output Then
                Dim oOutput As Output = CType(item, Output)
                Dim oRootOutput As Output
                If oOutput.IsFieldItem Then
                    oRootOutput = CType(CType(oOutput, StructItem).RetrieveRoot(), Output)
                Else
                    oRootOutput = oOutput
                End If
                Dim oAppObject As AppObject = CType(oRootOutput.ContainerObject, AppObject)
                If TypeOf oAppObject Is NativeObject Then
                    Return oOutput
                ElseIf TypeOf oAppObject Is MacroObject Then
                    Return GetOutputSource(CType(oRootOutput.Source, Output))
                End If
            ElseIf TypeOf item Is Input Then
                MsgBox("GetOutputSource: input not managed")
                Return Nothing
            Else
                'se non output source è Output
                Dim oSource As Output = CType(item.Source, Output)
                ' Any other target is resolved through its source, which must be an Output, and
                ' the search repeats from there.
                Return GetOutputSource(oSource)
            End If

            Return Nothing
        End Function

        ''' <summary>
        ''' pGetConnectedItem method
        ''' </summary>
        ''' <param name="objs"></param>
        ''' <param name="dir"></param>
        ''' <param name="objIndex"></param>
        ''' <param name="itemIndex"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function pGetConnectedItem(ByVal objs As AppObjects, ByVal dir As JALBERIO.Common.Items.eDirection, ByVal objIndex As Short, ByVal itemIndex As Short) As IConnectionItem
            ' objIndex and itemIndex are used as given, as positions in objs and in the object's
            ' input or output list. Any direction other than Input selects the outputs.
            Dim oAppObject As AppObject = CType(objs.Item(objIndex), AppObject)
            Dim oBaseItem As BaseItem
            If dir = JALBERIO.Common.Items.eDirection.Input Then
                oBaseItem = CType(oAppObject.Inputs.Item(CInt(itemIndex)), BaseItem)
            Else
                oBaseItem = CType(oAppObject.Outputs.Item(CInt(itemIndex)), BaseItem)
            End If
            Return oBaseItem
        End Function

        Private Shared Function pGetConnectedNode(ByVal objs As AppObjects, ByVal sKey As String) As IConnectionItem
            Dim appObjSIdx As String = Nothing
            ' Keys read: prefix character, object number, backslash, three-letter item kind, one
            ' separator character, item key. For "O3\RIN_Temp", appObjSIdx is "O3", so number 3
            ' selects objs.Item(2), and itemKey starts five characters after "O3", giving "Temp".
            ' itemTypeKey is "RIN_Temp" with "_Temp" cut off, giving "RIN". The key must contain a
            ' backslash.
            Dim indexPos As Integer = sKey.IndexOf("\")
            If indexPos <> -1 Then
                appObjSIdx = sKey.Substring(0, indexPos)
            End If
            Dim hIndex As Integer = CInt(appObjSIdx.Substring(1))
            Dim oAppObject As AppObject = CType(objs.Item(hIndex - 1), AppObject)

            Dim itemKey As String = sKey.Substring(Len(appObjSIdx) + 5)
            Dim itemTypeKey As String = sKey.Substring(Len(appObjSIdx) + 1)
            itemTypeKey = itemTypeKey.Substring(0, Len(itemTypeKey) - (Len(itemKey) + 1))

            ' RIN looks the key up in the inputs, ROU in the outputs and ATT in the attributes;
            ' any other kind returns Nothing.
            If itemTypeKey = "RIN" Then
                Dim oInput As Input = CType(oAppObject.Inputs, Inputs).Item(itemKey)
                Return oInput
            ElseIf itemTypeKey = "ROU" Then
                Dim oOutput As Output = CType(oAppObject.Outputs, Outputs).Item(itemKey)
                Return oOutput
            ElseIf itemTypeKey = "ATT" Then
                Dim attr As Attribute = CType(oAppObject.Attributes, Attributes).Item(itemKey)
                Return attr
            Else
                Return Nothing
            End If

        End Function

#End Region ' Functions

    End Class

End Namespace
