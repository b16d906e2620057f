' Parses a network profile XML document into a NetworkProfile that holds NVs and CPs. Build either
' loads a file or takes an element, resets NetworkItem's shared index state, and calls InnerBuild.
' InnerBuild reads the name and description, builds NVs from the first NVs element and CPs from
' the first CPs element in the document, then resets each typed CP to its default. Per-item fields
' are read from child elements by name and converted with VB conversions, and their types are
' resolved through the inherited type builder. Separate shared functions format fixed
' invalid-entry table strings as hex text.
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Utilities
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.FX.Types
Imports System.Xml

Namespace JALBERIO.FX.Profiles
    ''' <summary>
    '''     Represents the class responsible for parsing network profile files.
    ''' </summary>
    Public MustInherit Class NetworkProfileBuilder
        Inherits ProfileBuilder

#Region " Private variables "

        ''' <summary>
        ''' Profile name derived from the file name when building from a file.
        ''' </summary>
        Private msName As String

#End Region

#Region " Constants "

        '***********************'
        ' XML ELEMENT NAMES     '
        '***********************'
        Private Const XML_ELEM_NAME As String = "Name"
        ''' <summary>
        ''' Element names looked up in the profile: direct children of the root for the name and
        ''' description, and children of each NV or CP element for the per-item fields.
        ''' </summary>
        Private Const XML_ELEM_DESCRIPTION As String = "Description"
        Private Const XML_ELEM_PROGRAM_ID As String = "ProgramID"
        Private Const XML_ELEM_SD_STRING As String = "SDString"
        Private Const XML_ELEM_USER_CP_FILE As String = "UserCPFile"
        Private Const XML_ELEM_FILE_TYPE_II_VERSION As String = "FileTypeIIVersion"
        Private Const XML_ELEM_SNDHRTBT As String = "SndHrtBt"
        Private Const XML_ELEM_RCVHRTBT As String = "RcvHrtBt"
        Private Const XML_ELEM_NVs As String = "NVs"
        Private Const XML_ELEM_DIRECTION As String = "Direction"
        Private Const XML_ELEM_RCV_HRT_BT_ENABLE As String = "RcvHrtBtEnable"
        Private Const XML_ELEM_VISIBLE As String = "Visible"
        Private Const XML_ELEM_MANDATORY As String = "Mandatory"
        Private Const XML_ELEM_SNVT_TYPE As String = "SNVTType"
        Private Const XML_ELEM_SISD As String = "SISD"
        Private Const XML_ELEM_CPs As String = "CPs"
        Private Const XML_ELEM_VALUE As String = "Value"
        Private Const XML_ELEM_FIELDS As String = "Fields"
        Private Const XML_ELEM_CONN_INDEX As String = "ConnectionIndex"
        Private Const XML_ELEM_LON_PRIORITY As String = "Priority"

        '*******************************'
        ' Values for NV Config Table    '
        '*******************************'
        Private Const INV_DESC_TABLE_HIGH_BYTE As Byte = &H8E
        Private Const INV_SELF_DOC_FIRST_BYTE As Byte = &H20
        ''' <summary>
        ''' Supplies the characters of the invalid self-documentation string; its length also sizes
        ''' the byte buffer in InvalidSelfDocTable.
        ''' </summary>
        Private Const INV_NV_NAME As String = "Unused"
        Private Const INV_SNVT_TYPE As Integer = 0 ' unused
        ''' <summary>
        ''' Bit count of one byte; sizes the one-byte and two-byte bit arrays in InvalidConfigTable.
        ''' </summary>
        Private Const BYTE_LENGHT As Integer = 8

        '*******************************'
        ' VALUES FOR NV Direction Field '
        '*******************************'
        Private Const NULL_BYTE As Byte = &H0
        ''' <summary>
        ''' Only the exact text Input makes an input NV; any other Direction text, or no Direction
        ''' element at all, gives an output.
        ''' </summary>
        Private Const DIRECTION_INPUT As String = "Input"
        Private Const DIRECTION_OUTPUT As String = "Output"
#End Region

#Region " Constructors "

        Sub New(ByVal typeBuilder As TypeBuilderEx)
            MyBase.New(typeBuilder)
        End Sub

#End Region

#Region " Public functionality "

        ''' <summary>
        '''     Overloaded method
        ''' </summary>
        ''' <remarks>This method reset the lonIndex</remarks>
        Overloads Overridable Function Build(ByVal profEl As XmlElement) As NetworkProfile
            ' Resets NetworkItem's shared index state before parsing; Build(filename) also comes
            ' through here, so both entry points do this.
            NetworkItem.ResetIndexes()
            Return CType(InnerBuild(profEl), NetworkProfile)
        End Function
        ''' <summary>
        ''' Overloaded method 
        ''' </summary>
        ''' <param name="filename"></param>
        ''' <remarks>This method builds a NetworkProfile object from an XML file.</remarks>
        Overloads Overridable Function Build(ByVal filename As String) As NetworkProfile
            Dim doc As New XmlDocument()

            ' pGetProfName runs before Load, so msName is set even if Load throws on a missing or
            ' malformed file.
            msName = pGetProfName(filename)
            doc.Load(filename)

            ' Delegates to the element overload, which is Overridable, so a subclass override of
            ' it also handles builds from a file.
            Return Build(doc.DocumentElement)
        End Function

#End Region

#Region " Protected functionality "

        ''' <summary>
        '''     Scans all XML file with profile definition
        ''' </summary>
        ''' <param name="profEl"></param>
        Protected Overrides Function InnerBuild(ByVal profEl As XmlElement) As Object
            ' Root element = NetworkProfile
            If profEl Is Nothing Then
                ' A missing root gives Nothing rather than an empty profile.
                Return Nothing
            End If

            Dim node As XmlNode
            Dim name As String = Nothing
            Dim description As String = Nothing
            Dim netProfile As NetworkProfile
            Dim netEl As XmlNode
            Dim appName As String = Nothing
            Dim appID As String = Nothing
            Dim SDString As String = Nothing
            Dim userCPFile As String = Nothing

            ' Only direct children are read, and a later Name or Description overwrites an earlier
            ' one; an element with no text has no FirstChild, so the access throws.
            For Each node In profEl.ChildNodes
                Select Case node.Name

                    Case XML_ELEM_NAME
                        name = node.FirstChild.Value

                    Case XML_ELEM_DESCRIPTION
                        description = node.FirstChild.Value

                End Select
            Next

            netProfile = New NetworkProfile(name, description)

            ' The leading // makes the search start at the document root, so the first NVs element
            ' anywhere in the document is used, not only one under profEl; without one, the
            ' profile simply has no NVs.
            netEl = profEl.SelectSingleNode(String.Format("{0}{1}", "//", XML_ELEM_NVs))
            If netEl IsNot Nothing Then
                pBuildNVs(netEl, netProfile)
            End If

            netEl = profEl.SelectSingleNode(String.Format("{0}{1}", "//", XML_ELEM_CPs))
            If netEl IsNot Nothing Then
                pBuildCPs(netEl, netProfile)
            End If

            ' Runs after both lists are built, so every CP with a type is reset to its default,
            ' including CPs whose value was read from XML.
            pSetValuesForCP(netProfile)

            Return netProfile
        End Function

        ''' <summary>
        '''     Gets the profile name from filename
        ''' </summary>
        ''' <param name="fileName">profile filename</param>
        ''' <returns>profile name</returns>
        Protected Function pGetProfName(ByVal fileName As String) As String
            Dim startPos As Integer
            Dim endPos As Integer

            ' Example: "C:\prof\Room.xml" gives "Room". With no backslash, LastIndexOf returns -1
            ' and the start is 0. Without a dot after the last backslash, the rest of the name is
            ' used whole.
            startPos = fileName.LastIndexOf("\") + Len("\")
            endPos = fileName.LastIndexOf(".")
            If endPos < startPos Then
                endPos = fileName.Length
            End If

            Return fileName.Substring(startPos, endPos - startPos)
        End Function

#End Region

#Region " Private functionality "

        ''' <summary>
        '''     Obtains the NVs.
        ''' </summary>
        ''' <param name="nvsNode">NVs root element</param>
        ''' <param name="netProfile">Profile where nvs will be added.</param>
        Private Sub pBuildNVs(ByVal nvsNode As XmlNode, _
                              ByVal netProfile As NetworkProfile)

            ' Turns each child of the NVs element into a NetworkNV named after that child, reading
            ' its fields from the child's own children by element name; unknown field elements are
            ' ignored.
            Dim nvName As String = Nothing
            Dim nvType As JALBERIO.Common.Types.Type
            Dim nvNode As XmlNode
            Dim valueNode As XmlNode
            Dim nv As NetworkNV
            Dim snvtTypeString As String = Nothing
            Dim direction As String = Nothing
            Dim visible As Boolean
            Dim mandatory As Boolean
            Dim enableRcvHeartBeat As Boolean
            Dim sISD As String
            Dim nvConnIndex As Short


            For Each nvNode In nvsNode.ChildNodes
                ' Every per-NV value is reset, so a missing element gives its default.
                sISD = String.Empty
                snvtTypeString = String.Empty
                direction = Nothing
                visible = False
                mandatory = False
                enableRcvHeartBeat = False
                nvConnIndex = 0
                nvName = nvNode.Name

                For Each valueNode In nvNode.ChildNodes
                    Select Case valueNode.Name
                        Case XML_ELEM_DIRECTION
                            direction = valueNode.FirstChild.Value
                        Case XML_ELEM_VISIBLE
                            ' VB Boolean conversion: text such as True or False is accepted, and
                            ' text that cannot be converted throws InvalidCastException.
                            visible = CType(valueNode.FirstChild.Value, Boolean)
                        Case XML_ELEM_MANDATORY
                            mandatory = CType(valueNode.FirstChild.Value, Boolean)
                        Case XML_ELEM_SNVT_TYPE
                            snvtTypeString = valueNode.FirstChild.Value
                        Case XML_ELEM_LON_PRIORITY
                            ' The Priority element's text is parsed as a Boolean into this flag.
                            enableRcvHeartBeat = CType(valueNode.FirstChild.Value, Boolean)
                        Case XML_ELEM_SISD
                            If valueNode.FirstChild IsNot Nothing Then
                                sISD = valueNode.FirstChild.Value
                            End If
                        Case XML_ELEM_CONN_INDEX
                            ' Text that is not numeric or is outside the Short range throws here.
                            nvConnIndex = CType(valueNode.FirstChild.Value, Short)
                    End Select
                Next

                ' An NV without an SNVTType element passes an empty string to the type builder.
                nvType = moSNVTTypeBuilder.Build(snvtTypeString)
                If direction = DIRECTION_INPUT Then
                    nv = New NetworkNV(nvName, nvType, visible, mandatory, eDirection.Input, False)
                Else
                    nv = New NetworkNV(nvName, nvType, visible, mandatory, eDirection.Output, False)
                End If
                ' The connection index becomes the export index; it is 0 when the element is
                ' absent.
                nv.ExportIndex = nvConnIndex
                netProfile.AddItem(nv)
                ' Offset is zeroed after AddItem, so any offset AddItem assigns is overwritten.
                nv.Offset = 0

            Next
        End Sub
        ''' <summary>
        '''     Obtains the CPs.
        ''' </summary>
        ''' <param name="cpsNode">CPs root element</param>
        ''' <param name="netProfile">profile where the cps will be inserted.</param>
        Private Sub pBuildCPs(ByVal cpsNode As XmlNode, _
                              ByVal netProfile As NetworkProfile)

            ' Turns each child of the CPs element into a NetworkCP named after that child, with a
            ' value parsed from its Value text and replaced by the type's invalid value when out
            ' of range.
            Dim name As String = Nothing
            Dim oValue As String = Nothing
            Dim cp As NetworkCP
            Dim cpValue As Value = Nothing
            Dim snvtType As String = Nothing
            Dim cpType As JALBERIO.Common.Types.Type
            Dim cpNode As XmlNode
            Dim valueNode As XmlNode
            Dim visible As Boolean
            Dim mandatory As Boolean
            Dim sISD As String = Nothing
            Dim cpConnIndex As Short

            ' The value, flags and export index are reset per CP, so a missing element gives its default.
            For Each cpNode In cpsNode.ChildNodes
                oValue = Nothing
                cpValue = Nothing
                visible = False
                mandatory = False
                cpConnIndex = 0
                For Each valueNode In cpNode.ChildNodes
                    Select Case valueNode.Name
                        Case XML_ELEM_VISIBLE
                            visible = CType(valueNode.FirstChild.Value, Boolean)
                        Case XML_ELEM_SNVT_TYPE
                            ' snvtType is not reset per CP, so a CP without an SNVTType element
                            ' reuses the previous CP's type string.
                            snvtType = valueNode.FirstChild.Value
                        Case XML_ELEM_VALUE
                            ' The Value text passes through FixDecimal before it is parsed by the
                            ' type.
                            oValue = JALBERIO.Utilities.Converters.BaseConverter.FixDecimal(valueNode.FirstChild.Value)
                        Case XML_ELEM_MANDATORY
                            mandatory = CType(valueNode.FirstChild.Value, Boolean)
                        Case XML_ELEM_SISD
                            If valueNode.FirstChild IsNot Nothing Then
                                sISD = valueNode.FirstChild.Value
                            End If
                        Case XML_ELEM_CONN_INDEX
                            cpConnIndex = CType(valueNode.FirstChild.Value, Short)
                    End Select
                Next

                name = cpNode.Name
                cpType = moSNVTTypeBuilder.Build(snvtType)

                ' Struct types get no parsed value here and are constructed with a Nothing value.
                If Not TypeOf cpType Is StructType Then
                    cpValue = DirectCast(CType(cpType, AbstractType).CreateValue(oValue), Value)

                    ' Only types that define an invalid value are range-checked, and an
                    ' out-of-range value is replaced by that invalid value; other types keep the
                    ' parsed value as it is.
                    If CType(cpType, AbstractType).HasInvalid Then
                        If Converter.OutOfRange(cpType, cpValue) Then
                            cpValue = DirectCast(Converter.GetInvalid(cpType), Value)
                        End If
                    End If

                End If

                cp = New NetworkCP(name, cpType, cpValue, visible, mandatory, False)
                cp.ExportIndex = cpConnIndex
                netProfile.AddItem(cp)
                ' As with NVs, the offset is zeroed after AddItem.
                cp.Offset = 0
            Next

        End Sub

        ''' <summary>
        '''     Sets a value for every CPS in profile passed
        '''     as parameter.
        ''' </summary>
        ''' <param name="profile">profile with all CPs</param>
        Private Sub pSetValuesForCP(ByVal profile As NetworkProfile)
            If profile IsNot Nothing Then
                Dim cps As JALBERIO.Utilities.Collections.Generics.IReadOnlyList(Of INetworkItem) = profile.CPs
                Dim cpType As JALBERIO.Common.Types.Type
                Dim cp As NetworkCP

                ' The CPs list is typed as INetworkItem; For Each casts each element to NetworkCP.
                For Each cp In cps
                    cpType = cp.Type

                    If cpType IsNot Nothing Then
                        cp.ResetToDefault()
                    End If
                Next
            End If
        End Sub
#End Region

#Region " Public Shared functions "
        ''' <summary>
        '''     Builds the Configuration Table for the NV
        ''' </summary>
        ''' <param name="LonIndex">LonIndex of the NV</param>
        ''' <returns>A string with Config Table Values for this NV</returns>
        Public Shared Function InvalidConfigTable(ByVal LonIndex As Short) As String
            ' Builds a six-hex-digit config entry from two bit arrays that ExportManager turns
            ' into numbers. The first is a byte with positions 0 to 3 set. The second is a 16-bit
            ' value with positions 0 to 14 set and position 15 clear, and LonIndex is subtracted
            ' from it so that each NV index gives a different entry. The 16-bit part is written
            ' first, then the byte.
            Dim tmpBitArrayFirstByte As New BitArray(BYTE_LENGHT, False)
            Dim tmpBitArraySecondByte As New BitArray(2 * BYTE_LENGHT, False)
            Dim FirstByte As Byte
            Dim SecondByte As Integer

            tmpBitArrayFirstByte(0) = True
            tmpBitArrayFirstByte(1) = True
            tmpBitArrayFirstByte(2) = True
            tmpBitArrayFirstByte(3) = True

            'first four bits in zero (for user application normal priority)
            tmpBitArrayFirstByte(4) = False
            tmpBitArrayFirstByte(5) = False
            tmpBitArrayFirstByte(6) = False
            tmpBitArrayFirstByte(7) = False

            'Second byte of byte array
            tmpBitArraySecondByte(0) = True
            tmpBitArraySecondByte(1) = True
            tmpBitArraySecondByte(2) = True
            tmpBitArraySecondByte(3) = True
            tmpBitArraySecondByte(4) = True
            tmpBitArraySecondByte(5) = True
            tmpBitArraySecondByte(6) = True
            tmpBitArraySecondByte(7) = True
            tmpBitArraySecondByte(8) = True
            tmpBitArraySecondByte(9) = True
            tmpBitArraySecondByte(10) = True
            tmpBitArraySecondByte(11) = True
            tmpBitArraySecondByte(12) = True
            tmpBitArraySecondByte(13) = True
            tmpBitArraySecondByte(14) = True
            tmpBitArraySecondByte(15) = False

            'constant name byte for all invalid nv's
            FirstByte = ExportManager.BitsToByte(tmpBitArrayFirstByte)
            ' Example of the subtraction: LonIndex 3 lowers the 16-bit value by 3 before
            ' formatting, so increasing indexes give descending entries.
            SecondByte = CInt(ExportManager.BitsToInt16(tmpBitArraySecondByte)) - LonIndex

            ' X4 pads the 16-bit part to four digits and X2 pads the byte to two, giving six
            ' characters when the result is not negative.
            Return String.Format("{0:X4}{1:X2}", SecondByte, FirstByte)
        End Function
        ''' <summary>
        '''     Builds the Description Table for the NV
        ''' </summary>
        ''' <returns>A string with Description Table Values for this NV</returns>
        Public Shared Function InvalidDescTable() As String
            ' Formats the description high-byte constant followed by a zero byte, each as two
            ' uppercase hex digits, giving four characters; the string starts as Nothing, which
            ' String.Format writes as empty.
            Dim Bytes(1) As Byte
            Dim counter As Integer
            Dim tmpDescTable As String = Nothing

            Bytes(0) = NetworkProfileBuilder.INV_DESC_TABLE_HIGH_BYTE
            Bytes(1) = NetworkProfileBuilder.NULL_BYTE

            For counter = 0 To (Bytes.GetUpperBound(0))
                tmpDescTable = String.Format("{0}{1:X2}", tmpDescTable, Bytes(counter))
            Next

            Return tmpDescTable
        End Function
        ''' <summary>
        '''     Builds the Self Documentation Table for the NV
        ''' </summary>
        ''' <returns>A string with Self doc Table Values for this NV</returns>
        Public Shared Function InvalidSelfDocTable() As String
            Dim SelfDocTable As String = Nothing
            Dim Bytes(0) As Byte
            ' VB array bounds are inclusive, so this buffer has one byte more than the
            ' six-character name; the extra last byte is set to 0 as a terminator.
            Dim InvalidToBytes(INV_NV_NAME.Length) As Byte
            Dim ExportBytes As Byte()
            Dim i As Integer

            Bytes(0) = &H20
            For i = 0 To InvalidToBytes.GetLength(0) - 1
                If Not (i = InvalidToBytes.GetLength(0) - 1) Then
                    ' GetChar is 1-based, hence i + 1; the Asc code of each character is stored.
                    InvalidToBytes(i) = CByte(Asc(GetChar(INV_NV_NAME, i + 1)))
                Else
                    InvalidToBytes(i) = 0
                End If
            Next

            ' ExportBytes holds the leading byte plus the seven name bytes, eight in all, so the
            ' result is 16 hex characters: the leading byte, the name's character codes, then 00.
            ReDim ExportBytes(InvalidToBytes.GetLength(0))
            Array.Copy(Bytes, ExportBytes, 1)
            Array.Copy(InvalidToBytes, 0, ExportBytes, Bytes.GetLength(0), InvalidToBytes.GetLength(0))

            For i = 0 To ExportBytes.GetLength(0) - 1
                SelfDocTable = String.Format("{0}{1:X2}", SelfDocTable, ExportBytes(i))
            Next

            Return SelfDocTable
        End Function
#End Region

    End Class
End Namespace
