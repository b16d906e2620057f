' Converts the areas of a field application (.cdb) between three forms: a binary image, an XML
' document whose Export element holds hex-encoded Header, Section and Display nodes, and the
' in-memory CDBAreas collection. The layout depends on the format. A distributed image is split,
' through the header's descriptor table, into one header plus slave areas. Standalone and NV RAM
' documents are read as one control application area made of tables, plus a display area or an
' extended area holding global areas. Loading picks each area's class and ID from the node's
' Description attribute, so those strings must match the description constants exactly. Saving
' either rebuilds the whole Export element or patches existing nodes in place, which relies on the
' areas keeping the order of the nodes they came from.
Imports System.Xml

Namespace JALBERIO.FX
    ''' <summary>
    ''' Classe deputata alla gestione dell'import/export<br/>
    ''' della configurazione delle aree dell'applicazione di campo (.cdb).
    ''' </summary>
    Public Class ApplicationDecompiler

        ''' <summary>
        ''' Display area IDs used when a display is loaded in the NV RAM format; the other formats
        ''' use 33 and 34 below.
        ''' </summary>
        Private Const INTERMEDIATE_INTEGRATED_DISP_AREA_ID As Short = 64
        Private Const INTERMEDIATE_REMOTE_DISP_AREA_ID As Short = 65
        ''' <summary>
        ''' ID given to standalone control application areas and to MC and slave areas; in a
        ''' distributed image, only descriptor entries whose first byte equals this value are
        ''' extracted.
        ''' </summary>
        Private Const APPLICATION_AREA_ID As Short = 32
        Private Const INTEGRATED_DISPLAY_AREA_ID As Short = 33 '0x21 default integrated display from card type
        Private Const REMOTE_DISPLAY_AREA_ID As Short = 34  '0x22 default remote display from card type
        Private Const EVENT_AREA_ID As Short = 48 '0x30
        Private Const WEB_EVENT_AREA_ID As Short = 49 '0x31
        Private Const WEB_AREA_ID As Short = 50 '0x32
        Private Const TREND_LOG_AREA_ID As Short = 51 '0x33
        Private Const RESOURCES_AREA_ID As Short = 52 '0x34
        Private Const COMMISSIONIG_AREA_ID As Integer = 53 '0x35
        Private Const SMS_EVENT_AREA_ID As Short = 54 '0x36
        Private Const FAX_EVENT_AREA_ID As Short = 55 '0x37
        Private Const EMAIL_EVENT_AREA_ID As Short = 56 '0x38
        Private Const PRINTERS_AREA_ID As Short = 57 '0x39
        Private Const STRINGS_AREA_ID As Short = 58 '0x3A
        Private Const RES_REFS_AREA_ID As Short = 59 '0x3B
        ''' <summary>
        ''' IDs given to the extended area and to the three global areas it contains when they are
        ''' read from XML in _loadExtendedArea.
        ''' </summary>
        Private Const EXTENDED_AREA_ID As Short = 60 '0x3C
        Private Const GLOBAL_DESCRIPTORS_AREA_ID As Short = 61 '0x3D
        Private Const GLOBAL_FIXED_AREA_ID As Short = 62 '0x3E
        Private Const GLOBAL_VARIABLE_AREA_ID As Short = 63 '0x3F

        ''' <summary>
        ''' The Export element sits directly under the document element and holds Header, Section
        ''' and Display children, each with Position and Description attributes and hex text
        ''' content.
        ''' </summary>
        Private Const XML_ELEM_DEVICE As String = "Device"
        Private Const XML_ELEM_EXPORT As String = "Export"
        Private Const XML_ELEM_EXPORT_HEADER As String = "Header"
        Private Const XML_ELEM_EXPORT_SECTION As String = "Section"
        Private Const XML_ELEM_EXPORT_DISPLAY As String = "Display"
        Private Const XML_ATT_DESCRIPTION As String = "Description"
        Private Const XML_ATT_POSITION As String = "Position"

        ''' <summary>
        ''' Description texts that decide how a node is loaded or saved; they are compared exactly,
        ''' so they must match the Description attributes in the XML character for character.
        ''' </summary>
        Private Const STAND_ALONE_AREA As String = "StandAlone Table"
        Private Const INTERMEDIATE_AREA As String = "Intermediate Table"
        Private Const HEADER_OF_APPL As String = "Header of Application"
        Private Const MC_AREA As String = "MC Application Table"
        Private Const SLAVE_AREA As String = "Slave Application Table"
        Private Const REMOTE_DISP_AREA As String = "Remote Display"
        Private Const LOCAL_DISP_AREA As String = "Local Display"
        Private Const DISPLAY_AREA As String = "Dysplay Area"
        Private Const EXTENDED_AREA As String = "ExtendedArea"
        Private Const GLOBAL_DESCRIPTORS_AREA As String = "GlobalDescriptorsArea"
        Private Const GLOBAL_FIXED_AREA As String = "GlobalFixedArea"
        Private Const GLOBAL_VARIABLE_AREA As String = "GlobalVariableArea"
        ''' <summary>
        ''' Holds the same text as HEADER_OF_APPL.
        ''' </summary>
        Private Const STAND_ALONE_HEADER As String = "Header of Application"
        ''' <summary>
        ''' Table descriptions that pGetTypeFromDescription maps to table types.
        ''' </summary>
        Private Const OBJECTS_TABLE As String = "Objects Table"
        Private Const NV_DEFINITION_TABLE As String = "NV Definition Table"
        Private Const CP_DEFINITION_TABLE As String = "CP Definition Table"
        Private Const N2_TABLE As String = "N2 Points Table"
        Private Const LON_TABLE As String = "LON Table"
        Private Const CP_VALUES_TABLE As String = "CP Values Table"


#Region "Load From Binary"

        ''' <summary>
        ''' Loads a CDB from binary format.
        ''' </summary>
        ''' <param name="stream">Binary array</param>
        ''' <param name="cdbFormat">Format of CDB</param>
        Public Function LoadAreas(ByVal stream() As Byte, ByVal cdbFormat As Common.Types.eCDBApplicationFormat) As CDBAreas

            ' Only the distributed format is split into separate areas; any other format value
            ' treats the whole byte array as one slave area.
            If cdbFormat = Common.Types.eCDBApplicationFormat.DISTRIBUTED Then
                ' load distributed

                Return _loadDistributed(stream)
            Else

                Dim res As New CDBAreas

                ' The single area receives the full byte array, with no area ID or description
                ' given.
                Dim slsa As New SlaveArea(stream)
                res.Add(slsa)

                Return res

            End If

        End Function

        ''' <summary>
        ''' Loads a distributed .cdb from binary format.
        ''' </summary>
        Private Function _loadDistributed(ByVal _decimal() As Byte) As CDBAreas

            Dim res As New CDBAreas

            ' Each descriptor entry is 10 bytes: byte 0 is the area ID, byte 1 is not read, bytes
            ' 2-5 hold the area offset and bytes 6-9 hold its length within the whole image.
            Dim entry_bytes(9) As Byte
            Dim dsc_table As CDBTable
            Dim dsc_ptr As Int64
            Dim offset_bytes(3) As Byte
            Dim area_lenght_bytes(3) As Byte

            ' The header is parsed from the full image and added first, so the result starts with
            ' the HeaderArea, followed by the slave areas in descriptor order; _saveAreas depends
            ' on this order.
            Dim app_header As New HeaderArea(_decimal, -1, "")
            res.Add(app_header)

            ' loads tables descriptor
            dsc_table = app_header.Tables(eCDBApplicationTable.DescriptorsTable)

            ' examinates tables descriptor
            For dsc_ptr = 0 To dsc_table.Area.Length - 1 Step 10
                ' The descriptor table length is expected to be a multiple of 10; a shorter
                ' trailing entry would make this copy throw.
                System.Array.Copy(dsc_table.Area, dsc_ptr, entry_bytes, 0, entry_bytes.Length)
                ' Entries with any other area ID are skipped.
                If entry_bytes(0) = APPLICATION_AREA_ID Then
                    System.Array.Copy(entry_bytes, 2, offset_bytes, 0, 4)
                    System.Array.Copy(entry_bytes, 6, area_lenght_bytes, 0, 4)
                    ' The byte order of the 4-byte fields is decided by
                    ' ExportManager.BytesToInt64.
                    Dim offset As Int64 = ExportManager.BytesToInt64(offset_bytes)
                    Dim length As Int64 = ExportManager.BytesToInt64(area_lenght_bytes)
                    ' Rejects descriptors that point outside the image before anything is copied.
                    ' Example with a 1000-byte image: offset 100 and length 40 pass, but offset
                    ' 990 and length 20 fail because only 10 bytes are left. Comparing length with
                    ' LongLength - offset avoids overflowing offset + length.
                    If offset < 0 OrElse length < 0 OrElse offset > _decimal.LongLength OrElse length > _decimal.LongLength - offset Then
                        Throw New ArgumentException("Area descriptor exceeds the application image.", "_decimal")
                    End If
                    ' The length is at most the image length, so the narrowing to Integer fits. A
                    ' zero length gives an empty array, because the upper bound becomes -1.
                    Dim len As Integer = CType(length, Integer)
                    Dim area_array(len - 1) As Byte
                    System.Array.Copy(_decimal, offset, area_array, 0, len)

                    ' Each extracted area becomes its own SlaveArea, built from a copy, so changes
                    ' to the area don't reach the image buffer.
                    Dim slave As New SlaveArea(area_array)
                    res.Add(slave)
                End If
            Next

            Return res
        End Function

#End Region

#Region "Save To Binary"

        ''' <summary>
        ''' Patches an existing export document, given as UTF-8 bytes, with the current area
        ''' contents and returns the patched document, again as UTF-8 bytes. The array must hold the
        ''' XML export, not a binary image; nodes that _saveAreas doesn't rewrite come back
        ''' unchanged.
        ''' </summary>
        Public Function SaveAreas(ByVal areas As CDBAreas, ByVal stream() As Byte, ByVal cdbFormat As Common.Types.eCDBApplicationFormat) As Byte()

            Dim xmlstring As String = System.Text.Encoding.UTF8.GetString(stream)

            Dim xmlDoc As New XmlDocument
            ' LoadXml throws XmlException if the decoded text isn't well-formed XML.
            xmlDoc.LoadXml(xmlstring)
            Dim exportNode As XmlElement = xmlDoc.DocumentElement.SelectSingleNode(XML_ELEM_EXPORT)
            ' salva le aree
            _saveAreas(areas, xmlDoc, cdbFormat)

            ' OuterXml serialises the whole modified document, including the nodes that were not
            ' replaced.
            Return System.Text.Encoding.UTF8.GetBytes(xmlDoc.OuterXml)


        End Function

        ''' <summary>
        ''' Rewrites, in place, the nodes of the document's Export element that hold area data,
        ''' keeping their Position and Description attributes; all other nodes are left as they are.
        ''' </summary>
        Public Sub _saveAreas(ByVal areas As CDBAreas, ByVal oXmlDoc As XmlDocument, ByVal cdbFormat As Common.Types.eCDBApplicationFormat)

            Dim headArea As HeaderArea
            Dim cdbTable As CDBTable

            Dim newNode As XmlNode
            Dim oldNode As XmlNode
            Dim index As Integer
            Dim maxIndex As Integer
            Dim hexValue As String
            Dim tables As CDBTables
            Dim attrs(1) As String
            ' The Export element must exist under the document element; if it is missing, its
            ' first use throws NullReferenceException.
            Dim exportNode As XmlNode = oXmlDoc.DocumentElement.SelectSingleNode(XML_ELEM_EXPORT)

            Dim i As Integer
            Dim descr As String
            Dim hexarea As String
            Dim slave As SlaveArea
            Dim slave2 As SlaveArea

            If (cdbFormat = Common.Types.eCDBApplicationFormat.DISTRIBUTED) Then
                ' i is the index of the next area to write. It advances only when a node is
                ' replaced, so the areas must be in the same order as the Header and matching
                ' Section nodes, as _loadDistributed produces them: header first, then slave
                ' areas.
                i = 0

                ' Iterating by index stays valid while nodes are replaced, because ReplaceChild
                ' keeps the child count and each node's position.
                maxIndex = exportNode.ChildNodes.Count - 1

                For index = 0 To maxIndex
                    oldNode = exportNode.ChildNodes.Item(index)

                    If Not oldNode.NodeType = XmlNodeType.Comment Then
                        ' Empty elements are skipped; every other non-comment child must carry a
                        ' Description attribute, or the next line throws.
                        If Not oldNode.FirstChild Is Nothing Then
                            descr = oldNode.Attributes.Item(XML_ATT_DESCRIPTION).FirstChild.Value
                            Select Case oldNode.Name

                                Case XML_ELEM_EXPORT_SECTION
                                    'prova a renderli indipendente in modo che non serva ogni volta che si modifica la shicchera
                                    If descr = MC_AREA Or descr = SLAVE_AREA Then
                                        ' The implicit conversion throws InvalidCastException if
                                        ' the area at this index isn't a SlaveArea.
                                        slave = areas(i)
                                        hexarea = ExportManager.ByteToHex(slave.Area)
                                        ' The new node copies the old Position and Description,
                                        ' passed to CreateNode as name=value strings.
                                        attrs(0) = "Position=" + oldNode.Attributes.Item(XML_ATT_POSITION).FirstChild.Value
                                        attrs(1) = "Description=" + descr

                                        newNode = Common.Utilities.XMLUtility.CreateNode(oXmlDoc, XML_ELEM_EXPORT_SECTION, hexarea, attrs)
                                        exportNode.ReplaceChild(newNode, oldNode)
                                        i += 1
                                    End If
                                Case XML_ELEM_EXPORT_HEADER
                                    ' The same ordering rule applies here: the area at i must be a
                                    ' HeaderArea.
                                    headArea = areas(i)
                                    ' Only the DistributedHeader table of the header area is taken
                                    ' from memory.
                                    cdbTable = headArea.Tables(eCDBApplicationTable.DistributedHeader)
                                    hexarea = ExportManager.ByteToHex(cdbTable.Area)

                                    attrs(0) = "Position=" + oldNode.Attributes.Item(XML_ATT_POSITION).FirstChild.Value
                                    attrs(1) = "Description=" + descr

                                    ' aggiunge nodi
                                    hexValue = oldNode.FirstChild.Value
                                    ' Everything after the first 48 characters of the old text is
                                    ' kept, so the old header text must be at least 48 characters
                                    ' long or Substring throws. Example: a 60-character old value
                                    ' adds its last 12 characters after the new header hex.
                                    hexarea = hexarea + hexValue.Substring(48) 'aggiungo il descriptor area
                                    newNode = Common.Utilities.XMLUtility.CreateNode(oXmlDoc, XML_ELEM_EXPORT_HEADER, hexarea, attrs)
                                    exportNode.ReplaceChild(newNode, oldNode)
                                    i += 1
                            End Select

                        End If

                    End If
                Next

            Else
                ' Non-distributed formats: each area must convert to SlaveArea. Each pass rewrites
                ' the same nodes, so after the loop they hold the tables of the last area.
                For Each slave2 In areas

                    ' Only the Section described as the CP Values Table is replaced, using the
                    ' current CPsValuesTable of the area's control logic.
                    For Each childNode As XmlNode In exportNode.ChildNodes
                        If Not childNode.NodeType = XmlNodeType.Comment Then
                            If Not childNode.FirstChild Is Nothing Then
                                descr = childNode.Attributes.Item(XML_ATT_DESCRIPTION).FirstChild.Value
                                tables = slave2.ControlLogic.Tables
                                If childNode.Name = XML_ELEM_EXPORT_SECTION And descr = CP_VALUES_TABLE Then
                                    hexarea = ExportManager.ByteToHex(tables(eCDBApplicationTable.CPsValuesTable).Area)
                                    attrs(0) = "Position=" + childNode.Attributes.Item(XML_ATT_POSITION).FirstChild.Value
                                    attrs(1) = "Description=" + descr

                                    newNode = Common.Utilities.XMLUtility.CreateNode(oXmlDoc, XML_ELEM_EXPORT_SECTION, hexarea, attrs)
                                    exportNode.ReplaceChild(newNode, childNode)
                                End If
                            End If
                        End If
                    Next

                    ' SelectSingleNode returns the first Header child. The document must have one;
                    ' otherwise oldNode is Nothing and the next line throws.
                    oldNode = exportNode.SelectSingleNode(XML_ELEM_EXPORT_HEADER)

                    descr = oldNode.Attributes.Item(XML_ATT_DESCRIPTION).FirstChild.Value

                    ' The header node text is the StandaloneHeader table followed directly by the
                    ' StandalonePointers table, both in hex.
                    hexarea = ExportManager.ByteToHex(slave2.ControlLogic.Tables(eCDBApplicationTable.StandaloneHeader).Area)
                    hexarea = hexarea + ExportManager.ByteToHex(slave2.ControlLogic.Tables(eCDBApplicationTable.StandalonePointers).Area)

                    attrs(0) = "Position=" + oldNode.Attributes.Item(XML_ATT_POSITION).FirstChild.Value
                    attrs(1) = "Description=" + descr

                    newNode = Common.Utilities.XMLUtility.CreateNode(oXmlDoc, XML_ELEM_EXPORT_HEADER, hexarea, attrs)
                    exportNode.ReplaceChild(newNode, oldNode)
                Next

            End If


        End Sub


#End Region

#Region "Load From XML"

        ''' <summary>
        ''' Loads areas from an xml element.
        ''' </summary>
        Public Function LoadAreas(ByVal el As Xml.XmlElement, ByVal cdbFormat As Common.Types.eCDBApplicationFormat) As CDBAreas

            ' Builds the in-memory areas from the children of an Export element. The parsing
            ' depends on the format, and a format value not handled below returns an empty
            ' collection.
            Dim res As New CDBAreas

            Dim area As CDBArea

            ' Distributed format: each Header or Section child becomes one area, in document
            ' order, with its type chosen from its Description by pCreateArea.
            If cdbFormat = Common.Types.eCDBApplicationFormat.DISTRIBUTED Then

                ' set areas to MC cpu
                For Each oXmlNode As XmlNode In el.ChildNodes
                    ' verifica se il nodo non è un commento
                    If oXmlNode.NodeType = XmlNodeType.Comment Then Continue For

                    ' area elements
                    If (oXmlNode.Name = XML_ELEM_EXPORT_HEADER) Or (oXmlNode.Name = XML_ELEM_EXPORT_SECTION) Then
                        ' byte array
                        Dim binary() As Byte = ExportManager.HexToByte(oXmlNode.FirstChild.Value)
                        ' Header and Section nodes read here must have text content and a
                        ' Description attribute, since empty nodes aren't skipped on this path.
                        Dim areaDescription As String = oXmlNode.Attributes(XML_ATT_DESCRIPTION).FirstChild.Value
                        area = pCreateArea(binary, areaDescription, cdbFormat)
                        If Not area Is Nothing Then
                            res.Add(area) ' area
                        End If
                    End If
                Next

            Else
                ' leggo standalone e nvrams
                If cdbFormat = Common.Types.eCDBApplicationFormat.Standalone Then
                    ' Standalone format: one control application area built from the tables, then
                    ' a display area only if a Display node exists.
                    res.Add(_loadControlAppArea(el))

                    Dim display As CDBArea = _loadDisplay(el)
                    If (Not display Is Nothing) Then
                        res.Add(display)
                    End If

                ElseIf cdbFormat = Common.Types.eCDBApplicationFormat.NV_RAMS Then
                    ' NV RAM format: _loadControlAppArea stops at the ExtendedArea section, while
                    ' _loadExtendedArea collects that section and the global areas. The extended
                    ' entry is added even when it is Nothing.
                    res.Add(_loadControlAppArea(el))
                    res.Add(_loadExtendedArea(el))
                End If
            End If

            ' Numbers the control application areas in collection order, starting from 0, and
            ' stamps each with the load format. Other area types are skipped and take no number,
            ' so areas control, display, control get indexes 0 and 1.
            Dim area2 As ControlApplicationArea
            Dim devIndex As Short
            Dim eFWDBFormat As Common.Types.eCDBApplicationFormat = cdbFormat
            For Each area In res
                If TypeOf area Is ControlApplicationArea Then
                    area2 = area
                    area2.SetDeviceIndex(devIndex)
                    area2.SetFWDBFormat(eFWDBFormat)
                    devIndex += 1S
                End If

            Next

            Return res

        End Function

        ''' <summary>
        ''' Loads a remote or local display area from an xml element.
        ''' </summary>
        Public Function LoadDisplayArea(ByVal el As Xml.XmlElement) As CDBAreas

            ' Collects every non-empty Display child as an area. Descriptions are resolved with
            ' the NV RAM format, so a Remote Display gets ID 65 and a Local Display gets ID 64,
            ' while other descriptions give a plain CDBArea.
            Dim res As New CDBAreas

            Dim area As CDBArea

            For Each oXmlNode As XmlNode In el.ChildNodes
                ' verifica se il nodo non è un commento
                If oXmlNode.NodeType = XmlNodeType.Comment Then Continue For
                If oXmlNode.FirstChild Is Nothing Then Continue For
                ' display elements
                If oXmlNode.Name = XML_ELEM_EXPORT_DISPLAY Then
                    ' byte array
                    Dim binary() As Byte = ExportManager.HexToByte(oXmlNode.FirstChild.Value)
                    Dim disaplayDescription As String = oXmlNode.Attributes(XML_ATT_DESCRIPTION).FirstChild.Value
                    area = pCreateArea(binary, disaplayDescription, Common.Types.eCDBApplicationFormat.NV_RAMS)
                    If Not area Is Nothing Then
                        res.Add(area) ' area
                    End If
                End If
            Next

            Return res

        End Function

        ''' <summary>
        ''' Loads an extended (64-65) area from an xml element.
        ''' </summary>
        Public Function LoadExtendedArea(ByVal el As Xml.XmlElement) As ExtendedArea

            ' Returns Nothing when the element has no ExtendedArea section.
            Return _loadExtendedArea(el)

        End Function

        ''' <summary>
        ''' load a standalone application (AreaId = 32)
        ''' </summary>
        Private Function _loadControlAppArea(ByVal el As Xml.XmlElement) As ControlApplicationArea

            ' All tables go into one area with ID 32 and the standalone description, in document
            ' order.
            Dim casArea As New ControlApplicationArea(APPLICATION_AREA_ID, STAND_ALONE_AREA)
            Dim table As CDBTable

            For Each oXmlNode As XmlNode In el.ChildNodes
                ' verifica se il nodo non è un commento
                If oXmlNode.NodeType = XmlNodeType.Comment Then Continue For

                If oXmlNode.FirstChild Is Nothing Then Continue For

                ' Every non-comment child with content must have a Description attribute, whatever
                ' its element name.
                Dim description As String = oXmlNode.Attributes(XML_ATT_DESCRIPTION).FirstChild.Value

                If oXmlNode.Name = XML_ELEM_EXPORT_HEADER Then
                    Dim binary() As Byte = ExportManager.HexToByte(oXmlNode.FirstChild.Value)
                    ' The header bytes pass through CDBHeaderTable, and the table's Area is stored
                    ' rather than the raw bytes.
                    table = New CDBHeaderTable(binary, -1, description, eCDBApplicationTable.StandaloneHeader)
                    casArea.AddTable(table.Area, description, eCDBApplicationTable.StandaloneHeader)
                ElseIf oXmlNode.Name = XML_ELEM_EXPORT_SECTION Then
                    Select Case description
                        Case EXTENDED_AREA
                            ' Stops at the ExtendedArea section, leaving it and every later node
                            ' to _loadExtendedArea, so the control area's tables must come before
                            ' it.
                            Exit For
                        Case CP_VALUES_TABLE
                            Dim binary() As Byte = ExportManager.HexToByte(oXmlNode.FirstChild.Value)
                            ' CP values likewise pass through CDBCpValueTable before being stored.
                            table = New CDBCpValueTable(binary, -1, description, eCDBApplicationTable.CPsValuesTable)
                            casArea.AddTable(table.Area, description, eCDBApplicationTable.CPsValuesTable)
                        Case Else
                            Dim binary() As Byte = ExportManager.HexToByte(oXmlNode.FirstChild.Value)
                            ' Other sections are stored raw and typed by description; a
                            ' description not listed there gets the enum's default value.
                            casArea.AddTable(binary, description, pGetTypeFromDescription(description))
                    End Select
                End If
            Next

            Return casArea

        End Function

        ''' <summary>
        ''' loads a remote/integrated display (AreaId = 33/34)
        ''' </summary>
        Private Function _loadDisplay(ByVal el As Xml.XmlElement) As CDBArea

            ' Returns Nothing if there is no non-empty Display child; if there are several, the
            ' last one wins.
            Dim res As CDBArea = Nothing

            Dim binary() As Byte = Nothing

            For Each oXmlNode As XmlNode In el.ChildNodes
                ' verifica se il nodo non è un commento
                If oXmlNode.NodeType = XmlNodeType.Comment Then Continue For
                If oXmlNode.FirstChild Is Nothing Then Continue For
                If oXmlNode.Name = XML_ELEM_EXPORT_DISPLAY Then
                    binary = ExportManager.HexToByte(oXmlNode.FirstChild.Value)
                    ' Standalone format: a Remote Display gets ID 34 and a Local Display gets ID
                    ' 33.
                    res = pCreateArea(binary, oXmlNode.Attributes(XML_ATT_DESCRIPTION).FirstChild.Value, Common.Types.eCDBApplicationFormat.Standalone)
                End If
            Next

            Return res

        End Function

        ''' <summary>
        ''' loads an extended area containing a global area
        ''' </summary>
        Private Function _loadExtendedArea(ByVal el As Xml.XmlElement) As ExtendedArea

            ' res stays Nothing until the ExtendedArea section is read, so that section must come
            ' before the global sections, or adding to res throws. A second ExtendedArea section
            ' replaces res and drops the global areas collected so far.
            Dim res As ExtendedArea = Nothing

            Dim binary() As Byte = Nothing
            Dim gbArea As GlobalArea
            Dim gbDescArea As GlobalDescriptorsArea

            For Each oXmlNode As XmlNode In el.ChildNodes
                ' verifica se il nodo non è un commento
                If oXmlNode.NodeType = XmlNodeType.Comment Then Continue For
                If oXmlNode.FirstChild Is Nothing Then Continue For
                If oXmlNode.Name = XML_ELEM_EXPORT_SECTION Then
                    binary = ExportManager.HexToByte(oXmlNode.FirstChild.Value)
                    Dim todo As String = oXmlNode.Attributes(XML_ATT_DESCRIPTION).FirstChild.Value
                    ' Sections with other descriptions are ignored, which lets this run over the
                    ' same element as _loadControlAppArea.
                    Select Case todo
                        Case EXTENDED_AREA
                            res = New ExtendedArea(binary, EXTENDED_AREA_ID, todo)
                        Case GLOBAL_DESCRIPTORS_AREA
                            gbDescArea = New GlobalDescriptorsArea(binary, GLOBAL_DESCRIPTORS_AREA_ID, todo)
                            ' Global areas become children of the extended area, not entries of
                            ' the returned collection.
                            res.CDBAreas.Add(gbDescArea)
                        Case GLOBAL_FIXED_AREA
                            gbArea = New GlobalArea(binary, GLOBAL_FIXED_AREA_ID, todo)
                            res.CDBAreas.Add(gbArea)
                        Case GLOBAL_VARIABLE_AREA
                            gbArea = New GlobalArea(binary, GLOBAL_VARIABLE_AREA_ID, todo)
                            res.CDBAreas.Add(gbArea)
                    End Select
                End If
            Next

            Return res

        End Function

#End Region

#Region "Save to XML"

        ''' <summary>
        ''' Saves areas to Standalone,NV RAM and distributed CDB.
        ''' </summary>
        Public Sub SaveAreas(ByVal areas As CDBAreas, ByVal parentNode As Xml.XmlNode, ByVal cdbFormat As Common.Types.eCDBApplicationFormat)

            ' Only parentNode's owner document is used. The document element's existing Export
            ' child, which must exist, is replaced whole by the new one.
            Dim oXmlDoc As XmlDocument = parentNode.OwnerDocument
            Dim oXmlDocElement As XmlElement = oXmlDoc.DocumentElement
            Dim exportNode As XmlNode = oXmlDocElement.SelectSingleNode(XML_ELEM_EXPORT)

            ' The new element is built detached and swapped in at the end, so nothing from the old
            ' Export element is kept.
            Dim areaExportNode As XmlNode = oXmlDoc.CreateElement(XML_ELEM_EXPORT)

            If (cdbFormat = Common.Types.eCDBApplicationFormat.DISTRIBUTED) Then

                ' Position attributes count from 1 and increase by one for each node written,
                ' across all areas.
                Dim index As Integer = 1
                Dim newNodeName As String

                ' cicla le aree
                For Each cdbArea As CDBArea In areas

                    ' Distributed format: one node per area, a Header for the HeaderArea and a
                    ' Section for each other area, each holding that area's whole byte image.
                    If (TypeOf cdbArea Is HeaderArea) Then
                        newNodeName = XML_ELEM_EXPORT_HEADER
                    Else
                        newNodeName = XML_ELEM_EXPORT_SECTION
                    End If

                    ' esporta area in esadecimale
                    Dim hexValue As String = ExportManager.ByteToHex(cdbArea.Area)

                    ' aggiunge nodo
                    Dim newNode As XmlNode = Common.Utilities.XMLUtility.AddNode(oXmlDoc, areaExportNode, newNodeName, hexValue)
                    Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_POSITION, index)
                    Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_DESCRIPTION, cdbArea.Description)
                    index += 1
                Next

            ElseIf cdbFormat = Common.Types.eCDBApplicationFormat.Standalone Then
                Dim index As Integer = 1
                Dim newNodeName As String

                ' cicla le aree
                For Each cdbArea As CDBArea In areas

                    ' solo aree di controllo
                    If TypeOf cdbArea Is ControlApplicationArea Then

                        Dim tables As CDBTables = cdbArea.Tables

                        ' cicla le tabelle
                        For Each cdbTable As CDBApplicationTable In tables
                            If (cdbTable.Type = eCDBApplicationTable.StandaloneHeader) Then
                                newNodeName = XML_ELEM_EXPORT_HEADER
                            Else
                                newNodeName = XML_ELEM_EXPORT_SECTION
                            End If

                            ' esporta area in esadecimale
                            Dim hexValue As String = ExportManager.ByteToHex(cdbTable.Area)

                            ' aggiunge nodo
                            Dim newNode As XmlNode = Common.Utilities.XMLUtility.AddNode(oXmlDoc, areaExportNode, newNodeName, hexValue)
                            Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_POSITION, index)
                            Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_DESCRIPTION, cdbTable.Description)
                            index += 1
                        Next
                    Else
                        ' solo display
                        If (cdbArea.Description = REMOTE_DISP_AREA) Or (cdbArea.Description = LOCAL_DISP_AREA) Then

                            newNodeName = XML_ELEM_EXPORT_DISPLAY

                            ' esporta area in esadecimale
                            Dim hexValue As String = ExportManager.ByteToHex(cdbArea.Area)

                            ' aggiunge nodo
                            Dim newNode As XmlNode = Common.Utilities.XMLUtility.AddNode(oXmlDoc, areaExportNode, newNodeName, hexValue)
                            Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_POSITION, index)
                            Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_DESCRIPTION, cdbArea.Description)
                            index += 1
                        End If
                    End If

                Next

            ElseIf cdbFormat = Common.Types.eCDBApplicationFormat.NV_RAMS Then

                Dim index As Integer = 1
                Dim newNodeName As String

                ' cicla le aree
                For Each cdbArea As CDBArea In areas

                    ' solo aree di controllo
                    If TypeOf cdbArea Is ControlApplicationArea Then

                        Dim tables As CDBTables = cdbArea.Tables

                        ' cicla le tabelle
                        For Each cdbTable As CDBApplicationTable In tables
                            If (cdbTable.Type = eCDBApplicationTable.StandaloneHeader) Then
                                newNodeName = XML_ELEM_EXPORT_HEADER
                            Else
                                newNodeName = XML_ELEM_EXPORT_SECTION
                            End If

                            ' esporta area in esadecimale
                            Dim hexValue As String = ExportManager.ByteToHex(cdbTable.Area)

                            ' aggiunge nodo
                            Dim newNode As XmlNode = Common.Utilities.XMLUtility.AddNode(oXmlDoc, areaExportNode, newNodeName, hexValue)
                            Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_POSITION, index)
                            Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_DESCRIPTION, cdbTable.Description)
                            index += 1
                        Next
                    ElseIf TypeOf cdbArea Is ExtendedArea Then

                        newNodeName = XML_ELEM_EXPORT_SECTION
                        ' esporta area in esadecimale
                        Dim hexValue As String = ExportManager.ByteToHex(cdbArea.Area)

                        Dim newNode As XmlNode = Common.Utilities.XMLUtility.AddNode(oXmlDoc, areaExportNode, newNodeName, hexValue)
                        Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_POSITION, index)
                        Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_DESCRIPTION, cdbArea.Description)
                        index += 1

                        For Each cdbGlobalArea As CDBArea In cdbArea.CDBAreas

                            hexValue = ExportManager.ByteToHex(cdbGlobalArea.Area)

                            ' aggiunge nodo
                            newNode = Common.Utilities.XMLUtility.AddNode(oXmlDoc, areaExportNode, newNodeName, hexValue)
                            Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_POSITION, index)
                            Common.Utilities.XMLUtility.AddAttribute(oXmlDoc, newNode, XML_ATT_DESCRIPTION, cdbGlobalArea.Description)
                            index += 1
                        Next
                    End If

                Next
            End If

            ' sostituisce nodo export
            oXmlDocElement.ReplaceChild(areaExportNode, exportNode)

        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Creates an instance of CDBArea or specializations.<br/>
        ''' bozze del libro: pag. 49  Field Area ID
        ''' </summary>
        Private Function pCreateArea(ByVal area() As Byte, ByVal description As String, ByVal cdbFormat As Common.Types.eCDBApplicationFormat) As CDBArea

            ' Picks the area class and ID from the description; any description not listed becomes
            ' a plain CDBArea with ID -1, so the result is never Nothing.
            Select Case description
                ' Both MC and slave tables become a SlaveArea with the application ID 32.
                Case MC_AREA, SLAVE_AREA
                    Return New SlaveArea(area, APPLICATION_AREA_ID, description)

                Case HEADER_OF_APPL
                    ' The header gets ID -1, as in _loadDistributed.
                    Return New HeaderArea(area, -1, description)

                Case REMOTE_DISP_AREA
                    Dim areaId As Short
                    ' Example: a Remote Display loaded with NV_RAMS gets ID 65; with Standalone or
                    ' Distributed it gets 34.
                    If (cdbFormat = Common.Types.eCDBApplicationFormat.NV_RAMS) Then
                        areaId = INTERMEDIATE_REMOTE_DISP_AREA_ID
                    Else
                        areaId = REMOTE_DISPLAY_AREA_ID
                    End If
                    Return New DisplayArea(area, areaId, description, cdbFormat)

                Case LOCAL_DISP_AREA
                    Dim areaId As Short
                    ' Local displays follow the same rule, with IDs 64 and 33.
                    If (cdbFormat = Common.Types.eCDBApplicationFormat.NV_RAMS) Then
                        areaId = INTERMEDIATE_INTEGRATED_DISP_AREA_ID
                    Else
                        areaId = INTEGRATED_DISPLAY_AREA_ID
                    End If
                    Return New DisplayArea(area, areaId, description, cdbFormat)

            End Select

            Return New CDBArea(area, -1, description)

        End Function

        ''' <summary>
        ''' Ritorna il tipo della tabella partendo dalla sua descrizione
        ''' </summary>
        Private Function pGetTypeFromDescription(ByVal description As String) As eCDBApplicationTable

            ' A description not listed here leaves the Select with no Return, so the function
            ' yields the enum's default (zero) value.
            Select Case description
                ' This text equals STAND_ALONE_HEADER, so standalone headers map to
                ' StandaloneHeader.
                Case HEADER_OF_APPL
                    Return eCDBApplicationTable.StandaloneHeader
                Case OBJECTS_TABLE
                    Return eCDBApplicationTable.ObjectsTable
                Case NV_DEFINITION_TABLE
                    Return eCDBApplicationTable.NVsTable
                Case CP_DEFINITION_TABLE
                    Return eCDBApplicationTable.CPsTable
                Case N2_TABLE
                    Return eCDBApplicationTable.N2CrossTable
                Case LON_TABLE
                    Return eCDBApplicationTable.LONCrossTable
                Case CP_VALUES_TABLE
                    Return eCDBApplicationTable.CPsValuesTable
            End Select

        End Function

#End Region

    End Class

End Namespace
