' Wraps an SNVTTypeBuilder in one lazily created shared instance and adds lookups against an XML
' table file. Most Build and Get methods simply forward to the wrapped builder. The table lookups
' need calls in order: SetNVOTablesPaths stores two folders, SetNVOTableFileName picks one file
' and loads it, and only then can GetFactor, GetN2Factor and BuildNVOCompatibleList answer.
' VariableTypeIDs is the string list those lookups return.
Imports System.Text
Imports System.Xml
Imports JALBERIO.FX.Types
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Types
	Public Class TypeBuilderEx

		Private Const FX16_DEVICE_NAME As String = "FX16D0x"

		Private Const FX16_NVO_TABLE As String = "DBMCTable.xml"

		Private Const NVO_TABLE As String = "DBOEMTable.xml"

		Private Const SNVT_PREFIX As String = "SNVT"

		Private moTypeBuilder As SNVTTypeBuilder

		''' <summary>
		''' Created on the first GetInstance call; later calls return it and ignore their SNVTFile
		''' argument.
		''' </summary>
		Private Shared _theInstance As TypeBuilderEx

		''' <summary>
		''' Set by SetNVOTableFileName; BuildNVOCompatibleList reloads this file on each call
		''' instead of using NVOTableXmlDoc.
		''' </summary>
		Private msNVOTableFileName As String
		Private moSNVTsList As ArrayList
		Private msOemTablePath As String
		Private msMcTablePath As String

		''' <summary>
		''' Used by GetFactor and GetN2Factor; it is Nothing when no file was chosen or loading
		''' failed, and then both return 0.
		''' </summary>
		Private NVOTableXmlDoc As XmlDocument

		Private Sub New(ByVal filename As String)
			moTypeBuilder = SNVTTypeBuilder.GetInstance(filename)
		End Sub

		Public Shared Function GetInstance(ByVal SNVTFile As String) As TypeBuilderEx
			If _theInstance Is Nothing Then
				_theInstance = New TypeBuilderEx(SNVTFile)
			End If
			Return _theInstance
		End Function

		Public Function BuildEnumType(ByVal states As IStates) As EnumType
			Return moTypeBuilder.BuildEnumType(states)
		End Function

		Public Function Build(ByVal ID As String) As JALBERIO.Common.Types.Type
			Return moTypeBuilder.Build(ID)
		End Function

		Public Function BuildSignal(ByVal sID As String) As Signals.AnalogType
			Return moTypeBuilder.BuildSignal(sID)
		End Function

		Public Function BuildSignal(ByVal states As States) As Signals.DigitalType
			Return moTypeBuilder.BuildSignal(states)
		End Function

		Public Function GetIDFromName(ByVal STRUCT_ID As String, ByVal name As String) As String
			Return moTypeBuilder.GetIDFromName(STRUCT_ID, name)
		End Function

		Public Shared Function BuildText(ByVal len As Integer) As TextType
			Return SNVTTypeBuilder.BuildText(len)
		End Function

		Public Function BuildBehaviorAttribute(ByVal attNode As XmlNode, ByVal id As String) As EnumType
			Return moTypeBuilder.BuildBehaviorAttribute(attNode, id)
		End Function

		Public Function BuildHwAttribute(ByVal node As XmlNode, ByVal hwEnumType As eHwEnumType) As EnumType
			Return moTypeBuilder.BuildHwAttribute(node, hwEnumType)
		End Function

		Public Function GetSize(ByVal id As String) As Short
			Return moTypeBuilder.GetSize(id)
		End Function

		Public Function GetFactor(ByVal id As String) As Byte
			Return moTypeBuilder.GetFactor(id)
		End Function

		Public Function IsStruct(ByVal id As String) As Boolean
			Return moTypeBuilder.IsStruct(id)
		End Function

		''' <summary>
		''' Collects the index of each top-level element that has an SNVT_n child with n equal to
		''' iD. For example, with &lt;SNVT_105&gt;&lt;SNVT_39/&gt;&lt;/SNVT_105&gt; under the root,
		''' iD "39" yields "105". A matching parent without a numeric suffix adds "-1", and iD must
		''' match the integer exactly as it prints, so "039" finds nothing.
		''' </summary>
		Public Function BuildNVOCompatibleList(ByVal iD As String) As VariableTypeIDs

			Dim oXmlDoc As XmlDocument = New XmlDocument()
			Dim oNode As XmlNode
			Dim oNodeFather As XmlNode
			Dim oNodeSon As XmlNode
			Dim nIndex As Integer
			Dim xmlRoot As XmlElement
			Dim oCompatibleList As VariableTypeIDs = New VariableTypeIDs

			If iD Is Nothing Then
				Return Nothing
			End If

			oXmlDoc.XmlResolver = Nothing
			oXmlDoc.Load(msNVOTableFileName)

			xmlRoot = oXmlDoc.DocumentElement
			For Each oNode In xmlRoot.ChildNodes

				If Not (oNode.NodeType = XmlNodeType.Comment) Then
					For Each oNodeSon In oNode.ChildNodes
						If (pIsSNVTNode(oNodeSon.Name)) Then
							nIndex = pGetIndex(oNodeSon.Name)
							If nIndex.ToString() = iD Then
								oCompatibleList.Add(pGetIndex(oNode.Name).ToString())
							End If
						End If
					Next
				End If

			Next

			Return oCompatibleList

		End Function

		Public Sub ClearPool()
			moTypeBuilder.ClearPool()
		End Sub

		Public Sub SetNVOTablesPaths(ByVal oemTablePath As String, ByVal mcTablePath As String)
			msOemTablePath = oemTablePath
			msMcTablePath = mcTablePath
		End Sub

		''' <summary>
		''' Chooses the MC table for device FX16D0x and the OEM table for any other name, then loads
		''' it. If the needed folder was never set, the previous file name is kept and reloaded. Any
		''' failure clears NVOTableXmlDoc but leaves msNVOTableFileName set.
		''' </summary>
		Public Sub SetNVOTableFileName(ByVal deviceName As String)

			Try
				If deviceName = FX16_DEVICE_NAME Then
					If msMcTablePath IsNot Nothing Then
						msNVOTableFileName = IO.Path.Combine(msMcTablePath, FX16_NVO_TABLE)
					End If
				Else
					If msOemTablePath IsNot Nothing Then
						msNVOTableFileName = IO.Path.Combine(msOemTablePath, NVO_TABLE)
					End If
				End If

				If msNVOTableFileName IsNot Nothing Then
					NVOTableXmlDoc = New XmlDocument()
					NVOTableXmlDoc.XmlResolver = Nothing
					NVOTableXmlDoc.Load(msNVOTableFileName)
				End If
			Catch
				NVOTableXmlDoc = Nothing

			End Try

		End Sub

		''' <summary>
		''' Reads root/SNVT_nvoID/SNVT_objID. When that pair is absent, it falls back to the first
		''' child of SNVT_nvoID. For example,
		''' &lt;SNVT_105&gt;1&lt;SNVT_39&gt;2&lt;/SNVT_39&gt;&lt;/SNVT_105&gt; gives 2 for (105, 39)
		''' and 1 for (105, 7). If the text is outside the Byte range, CByte throws.
		''' </summary>
		Public Function GetFactor(ByVal nvoID As String, ByVal objID As String) As Byte

			If NVOTableXmlDoc Is Nothing Then
				Return 0
			End If

			Dim nvoNode As XmlNode
			Dim objNode As XmlNode

			Dim xmlRoot As XmlElement

			xmlRoot = NVOTableXmlDoc.DocumentElement
			nvoNode = xmlRoot.SelectSingleNode("SNVT_" & nvoID)
			If nvoNode IsNot Nothing Then
				objNode = nvoNode.SelectSingleNode("SNVT_" & objID)
				If objNode IsNot Nothing Then
					Return CByte(objNode.FirstChild.Value)
				Else
					Return CByte(nvoNode.FirstChild.InnerText)
				End If
			Else
				MsgBox("TypeBuilder_GetFactor combination nvo-obj " & nvoID & "-" & objID & " not found")
				Return 0
			End If
		End Function

		''' <summary>
		''' Unlike GetFactor, nvoID is the full element name with no SNVT_ prefix added. Returns 255
		''' when the element or its N2_Conv_Factor child is missing, and 0 when no table is loaded.
		''' </summary>
		Public Function GetN2Factor(ByVal nvoID As String) As Byte

			If NVOTableXmlDoc Is Nothing Then
				Return 0
			End If

			Dim nvoNode As XmlNode
			Dim objNode As XmlNode

			Dim xmlRoot As XmlElement

			xmlRoot = NVOTableXmlDoc.DocumentElement
			nvoNode = xmlRoot.SelectSingleNode(nvoID)
			If nvoNode IsNot Nothing Then
				objNode = nvoNode.SelectSingleNode("N2_Conv_Factor")
				If objNode IsNot Nothing Then
					Return CByte(objNode.FirstChild.Value)
				End If
			End If

			Return 255

		End Function

		''' <summary>
		''' Returns True only when the text before the first underscore is exactly SNVT. "SNVT_105"
		''' passes, while "N2_Conv_Factor" and names without an underscore fail.
		''' </summary>
		Private Function pIsSNVTNode(ByVal sTemp As String) As Boolean
			Dim sTmp As String
			Dim nIndex As Integer
			Dim bIsSNVTNode As Boolean = False

			nIndex = sTemp.IndexOf("_")
			If nIndex <> -1 Then
				sTmp = sTemp.Substring(0, nIndex)
				If sTmp = SNVT_PREFIX Then
					bIsSNVTNode = True
				Else

				End If
			Else

			End If
			Return bIsSNVTNode
		End Function

		''' <summary>
		''' Parses the text after the first underscore and gives -1 if there is no underscore or no
		''' number there. For example, "SNVT_105" gives 105 and "SNVT_X" gives -1.
		''' </summary>
		Private Function pGetIndex(ByVal Temp As String) As Integer
			Dim sTemp As String
			Dim nIndex2 As Integer
			nIndex2 = Temp.IndexOf("_")
			If nIndex2 <> -1 Then
				sTemp = Temp.Substring(nIndex2 + 1)
				Try
					pGetIndex = CInt(sTemp)
				Catch ex As Exception
					pGetIndex = -1
				End Try
			Else
				pGetIndex = -1
			End If
		End Function

	End Class

	<Serializable()> _
	Public Class VariableTypeIDs
		Inherits CollectionBase

		Public Sub New()
			MyBase.New()
		End Sub

		''' <summary>
		''' Splits on commas without trimming, so "1, 2" stores "1" and " 2", and an empty string
		''' gives one empty entry.
		''' </summary>
		Public Sub New(ByVal compLst As String)
			MyBase.New()
			Const CHAR_SEPARATOR As String = ","
			Dim tokens As String()
			Dim i As Integer
			tokens = Split(compLst, CHAR_SEPARATOR)

			For i = 0 To tokens.GetUpperBound(0)
				InnerList.Add(tokens(i))
			Next
		End Sub


		Public Sub Add(ByVal typeID As String)

			InnerList.Add(typeID)

		End Sub

		Public ReadOnly Property Item(ByVal iIndex As Integer) As String
			Get
				Return (DirectCast(InnerList.Item(iIndex), String))
			End Get
		End Property

		''' <summary>
		''' Scans linearly and stops at the first equal entry; an empty list gives False.
		''' </summary>
		Public Function Exist(ByVal id As String) As Boolean
			Dim sElement As String
			Dim vElement As Object
			Dim bFound As Boolean

			For Each vElement In InnerList
				sElement = DirectCast(vElement, String)
				If sElement = id Then
					bFound = True
					Exit For
				End If
			Next vElement

			Exist = bFound
		End Function

		''' <summary>
		''' Joins entries with commas and no trailing separator, so ("1","2") gives "1,2" and an
		''' empty list gives an empty string.
		''' </summary>
		Public Overrides Function ToString() As String
			Dim strBuilder As StringBuilder = New StringBuilder
			Dim iCtr As Integer = 0
			Dim sElement As String
			Dim vElement As Object

			For Each vElement In InnerList
				sElement = DirectCast(vElement, String)
				strBuilder.Append(sElement)
				iCtr = iCtr + 1

				If iCtr < InnerList.Count Then
					strBuilder.Append(",")
				End If
			Next vElement

			Return strBuilder.ToString

		End Function


	End Class


End Namespace
