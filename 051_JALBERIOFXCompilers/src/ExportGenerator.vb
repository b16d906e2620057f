' Builds the hexadecimal text of a control descriptor block: a fixed header, a table of pointers,
' the object table, the NV and CP tables and the CP values. ExportNVs and ExportCPs set each
' item's ExportIndex. FillUpObjInputs later reads those indexes to write source references into
' the firmware bytes of native object inputs, so it must run after both. ExportPointers works out
' table offsets from the hex lengths of tables already exported, at two hex characters per byte,
' starting after the 34 bytes of header and pointers. Numeric values go through BitConverter and
' ExportManager.SwapBytes before hex encoding.
Imports System.Text
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Compilers
Public Class ExportGenerator
#Region "Data Structure Definition"
    Public Const DIM_CDB_CHECKSUM As Integer = 2       ' 2 Bytes
    Public Const DIM_CDB_SIZE As Integer = 2           ' 2 Bytes
    Public Const DIM_CDB_DEVICE_ID As Integer = 4      ' 4 Bytes
    Public Const DIM_CDB_APP_ID As Integer = 4         ' 4 Bytes
    Public Const DIM_CDB_PROGRAM_ID As Integer = 8     ' 8 Bytes
    Public Const DIM_CDB_CLASS_ID As Integer = 2       ' 2 Bytes
    Public Const DIM_CDB_CUST_ID As Integer = 2        ' 2 Bytes
    Public Const DIM_CDB_HEADER As Integer = 20        ' 20 Bytes
    Public Const DIM_CDB_PTR_OBJ_TABLE As Integer = 2  ' 2 Bytes
    Public Const DIM_CDB_PTR_NV_TABLE As Integer = 2   ' 2 Bytes
    Public Const DIM_CDB_PTR_CP_TABLE As Integer = 2   ' 2 Bytes
    Public Const DIM_CDB_PTR_N2OPEN_TABLE As Integer = 2  ' 2 Bytes
    Public Const DIM_CDB_PTR_LON_TABLE As Integer = 2  ' 2 Bytes
    Public Const DIM_CDB_PTR_CP_VAL_TABLE As Integer = 2  ' 2 Bytes
    Public Const DIM_CDB_PTR_NV_VAL_TABLE As Integer = 2  ' 2 Bytes
    ''' <summary>
    ''' Seven 2-byte pointer slots in the order listed above. ExportPointers writes the object, NV
    ''' and CP table slots, and also the CP values slot when CP values exist; the other slots stay
    ''' zero.
    ''' </summary>
    Public Const DIM_CDB_PTR As Integer = DIM_CDB_PTR_OBJ_TABLE + _
                                          DIM_CDB_PTR_NV_TABLE + _
                                          DIM_CDB_PTR_CP_TABLE + _
                                          DIM_CDB_PTR_N2OPEN_TABLE + _
                                          DIM_CDB_PTR_LON_TABLE + _
                                          DIM_CDB_PTR_CP_VAL_TABLE + _
                                          DIM_CDB_PTR_NV_VAL_TABLE ' 14 Bytes
#End Region

#Region "Module Varialbles"
    ''' <summary>
    ''' Used only by pExportNV, to look up the factor for an NV type paired with the type of its
    ''' source output.
    ''' </summary>
    Private moTypeBuilder As TypeBuilderEx
#End Region

#Region "Constructor"
    Public Sub New(ByVal typeBuilder As TypeBuilderEx)
        moTypeBuilder = typeBuilder
    End Sub

    ''' <summary>
    ''' Sets up the stand-alone application logger for the given stream and log file.
    ''' </summary>
    Public Sub Log(ByVal logFile As String, _
                          ByVal appStream As String)
        Dim oLogger As New ExportLogger()
        ExportLogger.CreateStandAloneApplLogger(appStream, _
                                                logFile)
    End Sub
#End Region

#Region "Public Methods"

    ''------------------------------------------------------------------------
    ''      NAME:   ExportHeader()
    ''
    ''      PURPOSE:    Exports Control Descriptor Block Header
    ''
    ''      PARAMS:     snCDBTabSize : size of tables CDB size(no id, checksum and size)
    ''                  snDeviceID: Device id
    ''                  sHex: Hexadecimal Export string
    ''
    ''      RETURNS:    hexadecimal value (section header)
    ''
    Public Function ExportHeader(ByVal snCDBTabSize As Short, _
                                 ByVal snDeviceID As Short, _
                                 ByVal sHex As String) As String
        Dim nIndex As Long
        ' Filled back to back as checksum, size, device ID, app ID, program ID and customer ID at
        ' offsets 0, 2, 4, 6, 8 and 10; the 8-byte customer ID ends at byte 18.
        Dim aHeader(DIM_CDB_HEADER - 1) As Byte
        Dim abChecksum(DIM_CDB_CHECKSUM - 1) As Byte
        Dim abCDBSize(DIM_CDB_SIZE - 1) As Byte
        Dim abDeviceID(1) As Byte
        Dim abAppID(1) As Byte
        Dim abCustomerID(7) As Byte
        Dim abProgramID(3) As Byte

        Dim snSize As Short

        ' import value CDB size
        snSize = 34S + snCDBTabSize - DIM_CDB_CHECKSUM
        abCDBSize = ExportManager.SwapBytes(System.BitConverter.GetBytes(snSize))

        '' import value DEVICE ID
        abDeviceID = ExportManager.SwapBytes(System.BitConverter.GetBytes(snDeviceID))

        ' import value APP ID
        abAppID = ExportManager.SwapBytes(System.BitConverter.GetBytes(CShort(0)))

        'import value PRG ID
        abProgramID = ExportManager.SwapBytes(System.BitConverter.GetBytes(CInt(0)))

        'import value CUST ID
        abCustomerID = ExportManager.SwapBytes(System.BitConverter.GetBytes(CLng(0)))


        sHex = String.Format("{0}{1}{2}{3}{4}", _
                            sHex, _
                            ExportManager.ByteToHex(abCDBSize), _
                            ExportManager.ByteToHex(abDeviceID), _
                            ExportManager.ByteToHex(abProgramID), _
                            ExportManager.ByteToHex(abCustomerID))

        '------  Fill header structure ----------------------------
        ' fill checksum
        nIndex = 0
        ' abChecksum is freshly allocated and never assigned, so the checksum slot is copied in as
        ' zero bytes.
        abChecksum.CopyTo(aHeader, nIndex)
        nIndex = nIndex + DIM_CDB_CHECKSUM
        'fill CDB Size
        abCDBSize.CopyTo(aHeader, nIndex)
        nIndex = nIndex + DIM_CDB_SIZE  ' + 2 Byte
        ' fill Device ID
        abDeviceID.CopyTo(aHeader, nIndex)
        ' Advances by the 2 bytes of the Short device ID.
        nIndex = nIndex + 2  ' + 2 byte

        ' fill App ID
        abAppID.CopyTo(aHeader, nIndex)
        nIndex = nIndex + 2  ' + 2 byte
        ' fill Program ID
        abProgramID.CopyTo(aHeader, nIndex)
        nIndex = nIndex + 4  ' + 4 byte
        ' fill Customer ID
        abCustomerID.CopyTo(aHeader, nIndex)
        '-------------------------------------------------------------------

        Return ExportManager.ByteToHex(aHeader)
    End Function


    ''------------------------------------------------------------------------
    ''      NAME:   ExportPointers()
    ''
    ''      PURPOSE:    Exports pointers
    ''
    ''      PARAMS:     objsTable, NVTable, CPTable, CPValuesTable: exported tables (hexadecimal)
    ''
    ''      RETURNS:    hexadecimal value (section pointers)
    ''
    Public Function ExportPointers(ByVal objsTable As String, _
                                   ByVal NVTable As String, _
                                   ByVal CPTable As String, _
                                   ByVal CPValuesTable As String) As String
        Dim aHeader(DIM_CDB_PTR - 1) As Byte
        Dim index As Integer
        Dim abPointerObjTab() As Byte

        ' 34 is the header (20 bytes) plus the pointer block (14 bytes), so the object table
        ' starts right after them.
        index = 34 'size of previous defined structures
        'import pointer to Objects Table
        abPointerObjTab = ExportManager.SwapBytes( _
                                System.BitConverter.GetBytes(System.Convert.ToUInt16(index)))
        abPointerObjTab.CopyTo(aHeader, 0)

        'import pointerObj Table + NV Table
        index += objsTable.Length \ 2
        abPointerObjTab = ExportManager.SwapBytes( _
                          System.BitConverter.GetBytes(System.Convert.ToUInt16(index)))
        abPointerObjTab.CopyTo(aHeader, DIM_CDB_PTR_OBJ_TABLE)
        ' After this addition the index points past the NV table, which is where the CP table
        ' starts.
        index += NVTable.Length \ 2

        abPointerObjTab = ExportManager.SwapBytes( _
                          System.BitConverter.GetBytes(System.Convert.ToUInt16(index)))
        abPointerObjTab.CopyTo(aHeader, _
                               DIM_CDB_PTR_OBJ_TABLE + _
                               DIM_CDB_PTR_NV_TABLE)

        ' A Nothing CPValuesTable leaves the CP values slot zero. ExportCPValues returns Nothing
        ' when there are no CPs, and the CP table length is only used in this branch.
        If Not CPValuesTable Is Nothing Then
            index += CPTable.Length \ 2

            abPointerObjTab = ExportManager.SwapBytes( _
                              System.BitConverter.GetBytes(System.Convert.ToUInt16(index)))
            ' Offset 10 is the CP values slot, which skips the N2OPEN and LON slots.
            abPointerObjTab.CopyTo(aHeader, _
                                   DIM_CDB_PTR_OBJ_TABLE + _
                                   DIM_CDB_PTR_NV_TABLE + _
                                   DIM_CDB_PTR_CP_TABLE + _
                                   DIM_CDB_PTR_N2OPEN_TABLE + _
                                   DIM_CDB_PTR_LON_TABLE)
        End If


        Return ExportManager.ByteToHex(aHeader)
    End Function

    Public Function ExportNVs(ByVal profile As DeviceProfile) As String
        ' Output is a 2-byte prefix whose second byte is the NV count, then 6-byte entries for
        ' device outputs, then entries for the other NVs. Each group has its own offset counter
        ' starting at 0.
        Dim sNVsTable As String
        Dim sNV As String
        Dim aPreID(1) As Byte
        Dim snNVNTotal As Short
        Dim snNVNFirst As Short
        Dim snOffsetIn As Int16
        Dim snOffsetOut As Int16
        Dim oNV As DeviceNV
        Dim sbNVsIn As New StringBuilder
        Dim sbNVsOut As New StringBuilder

        aPreID(0) = 0
        If Not profile Is Nothing AndAlso Not profile.NVs Is Nothing Then
            ' The count byte covers only the NVs written below, and device outputs are counted
            ' apart because their group comes first. CByte throws OverflowException above 255.
            For Each oNV In profile.NVs
                If Not oNV.Type Is Nothing And oNV.IsConnected Then
                    aPreID(1) = CByte(aPreID(1) + 1)
                    If oNV.Direction = eDirection.Output Then snNVNFirst += 1
                End If
            Next
        Else
            aPreID(1) = 0
        End If

        sNVsTable = ExportManager.ByteToHex(aPreID)

        If Not profile Is Nothing AndAlso Not profile.NVs Is Nothing Then
            snNVNTotal = 0
            'export nvs
            For Each oNV In profile.NVs
                If Not oNV.Type Is Nothing And oNV.IsConnected Then
                    If oNV.Direction = eDirection.Output Then
                        sNV = Me.pExportNV(oNV, snOffsetIn)
                        sbNVsIn.Append(sNV)
                        ' Offsets add up type lengths within this group, so outputs of lengths 2
                        ' and 4 get offsets 0 and 2.
                        snOffsetIn += CShort(oNV.Type.Length)
                        oNV.ExportIndex = snNVNTotal
                        snNVNTotal += 1
                    Else
                        sbNVsOut.Append(Me.pExportNV(oNV, snOffsetOut))
                        snOffsetOut += CShort(oNV.Type.Length)
                        oNV.ExportIndex = snNVNFirst
                        snNVNFirst += 1
                    End If

                    ' Export indexes above follow table order: device outputs from 0, then the
                    ' other NVs after them. Unconnected or untyped NVs get -1, and
                    ' FillUpObjInputs reads these indexes later.
                Else
                    oNV.ExportIndex = -1
                End If
            Next

            Return String.Format("{0}{1}{2}", _
                                    sNVsTable, _
                                    sbNVsIn.ToString, _
                                    sbNVsOut.ToString)
        Else
            ' With no profile or no NV list, the result is only the 2-byte prefix with a count of
            ' zero.
            Return sNVsTable
        End If
    End Function

    'public Methods
    Public Function ExportCPs(ByVal profile As DeviceProfile) As String
        ' Same layout as ExportNVs but for CPs: a 2-byte prefix with the connected count, then one
        ' 4-byte entry per connected CP. Offsets add up CP type lengths, and ExportIndex numbers
        ' CPs 0, 1, 2 in list order; unconnected CPs get -1.
        Dim sCPsTable As String
        Dim aPreID(1) As Byte
        Dim snCPNTotal As Short
        Dim snOffset As Short
        Dim oCP As DeviceCP
        Dim sbCPs As New StringBuilder
        Dim sCP As String

        aPreID(0) = 0
        If Not profile Is Nothing AndAlso Not profile.CPs Is Nothing Then
            ' The count byte covers only connected CPs. CByte throws
            ' OverflowException above 255.
            For Each oCP In profile.CPs
                If oCP.IsConnected Then aPreID(1) = CByte(aPreID(1) + 1)
            Next
        Else
            aPreID(1) = 0
        End If

        sCPsTable = ExportManager.ByteToHex(aPreID)

        If Not profile Is Nothing AndAlso Not profile.CPs Is Nothing Then
            snCPNTotal = 0
            For Each oCP In profile.CPs
                If oCP.IsConnected Then
                    sCP = Me.pExportCP(oCP, snOffset)
                    sbCPs.Append(sCP)
                    snOffset += CShort(oCP.Type.Length)

                    oCP.ExportIndex = snCPNTotal
                    snCPNTotal += 1
                Else
                    oCP.ExportIndex = -1
                End If
            Next

            Return String.Format("{0}{1}", _
                                    sCPsTable, _
                                    sbCPs.ToString)
        Else
            Return sCPsTable
        End If
    End Function
    ''------------------------------------------------------------------------
    Public Function ExportCPValues(ByVal profile As DeviceProfile) As String
        ' Joins the raw values of exported CPs in list order; struct CPs are written field by
        ' field through pGetCPFieldValue.
        Dim oCP As DeviceCP
        Dim aRaw() As Byte
        Dim sbCPVals As New StringBuilder
        Dim sCPVal As String
        Dim oField As BaseItem
        If Not profile Is Nothing AndAlso Not profile.CPs Is Nothing Then

            For Each oCP In profile.CPs
                If oCP.IsExported Then
                    If Not TypeOf oCP.Type Is StructType Then
                        aRaw = JALBERIO.Common.Items.Converter.ValueToRaw(oCP, True)
                        sCPVal = ExportManager.ByteToHex(aRaw)
                        sbCPVals.Append(sCPVal)
                    Else
                        For Each oField In CType(oCP, StructItem).Fields
                            aRaw = pGetCPFieldValue(oField)
                            sCPVal = ExportManager.ByteToHex(aRaw)
                            sbCPVals.Append(sCPVal)
                        Next
                    End If
                End If
            Next
            ' Returns Nothing for a missing profile, a missing CP list or an empty list, and
            ' ExportPointers uses that to skip the CP values pointer. A list with CPs where none
            ' are exported gives an empty string.
            If profile.CPs.Count > 0 Then
                Return sbCPVals.ToString
            End If
        End If
        Return Nothing
    End Function

    Public Sub FillUpObjInputs(ByVal objs As AppObjects, ByVal profile As Profiles.DeviceProfile)
        ' Depends on ExportIndex values set by ExportNVs and ExportCPs, so it must run after them.
        ' Device output NVs and CPs feed object inputs with their export index and sub-index -1,
        ' and struct fields use their offsets as sub-index. Object outputs feed their targets
        ' last.
        Dim oDevNV As DeviceNV
        Dim oDevCP As DeviceCP

        If Not profile Is Nothing AndAlso Not profile.NVs Is Nothing Then
            For Each oDevNV In profile.NVs
                If oDevNV.Direction = eDirection.Output Then
                    If oDevNV.IsConnected And Not oDevNV.Type Is Nothing Then
                        pSupplyInputs(oDevNV, _
                                      ExportManager.eRefType.NVISupply, _
                                      oDevNV.ExportIndex, _
                                      -1, _
                                      oDevNV.Type.TypeInfo.Factor)
                    End If
                    ' Struct fields are checked one by one even when the NV itself is unconnected
                    ' or untyped.
                    pSupplyWithFields(oDevNV, ExportManager.eRefType.NVISupply)
                End If
            Next
        End If

        If Not profile Is Nothing AndAlso Not profile.CPs Is Nothing Then
            For Each oDevCP In profile.CPs
                If oDevCP.IsConnected Then
                    pSupplyInputs(oDevCP, _
                                  ExportManager.eRefType.CPSupply, _
                                  oDevCP.ExportIndex, _
                                  -1, _
                                  oDevCP.Type.TypeInfo.Factor)
                End If
                pSupplyWithFields(oDevCP, ExportManager.eRefType.CPSupply)
            Next
        End If

        pFillUpObjectInputs(objs)
    End Sub
    Private Sub pFillUpObjectInputs(ByVal objs As AppObjects)
        ' Walks objects depth first and enters macro objects through their own AppObjects. Each
        ' connected output gives its targets a reference built from the source object's ExecOrder
        ' and the source output's Index.
        Dim outSource As Output
        Dim outItem As Output
        Dim macroObj As MacroObject

        If Not objs Is Nothing Then
            For Each oObj As AppObject In objs
                If Not oObj.Outputs Is Nothing Then
                    For Each outItem In oObj.Outputs
                        If outItem.Connected Then
                            ' The reference and the factor come from the resolved source output,
                            ' not from outItem itself.
                            outSource = JALBERIO.FX.Objects.Connector.GetOutputSource(outItem)
                            pSupplyInputs(outItem, _
                                          ExportManager.eRefType.OutputSupply, _
                                          outSource.ContainerObject.ExecOrder, _
                                          outSource.Index, _
                                          outSource.Type.TypeInfo.Factor)
                        End If
                    Next
                End If

                If TypeOf oObj Is MacroObject Then
                    macroObj = CType(oObj, MacroObject)
                    pFillUpObjectInputs(macroObj.AppObjects)
                End If
            Next oObj

        End If
    End Sub
    ''-----------------------------------------------------------------------------------
    ''      NAME:   ExportObjects()
    ''
    ''      PURPOSE:    Exports  objects in logic
    ''
    ''      PARAMS:     objs : objects to be exported
    ''
    ''      RETURNS:    hexadecimal value
    Public Function ExportObjects(ByVal objs As AppObjects) As String
        ' Adds up each object's CDB dimension, with macros computing theirs from their contents,
        ' while joining the object exports. The 4-byte object table header is then put in front.
        Dim sOBJsTable As String
        Dim objDim As Short
        Dim objsExport As New StringBuilder

        If Not objs Is Nothing Then

            For Each oApp As AppObject In objs
                objsExport.Append(oApp.Export())
                If TypeOf oApp Is NativeObject Then
                    Dim oNativeObj As NativeObject = CType(oApp, NativeObject)
                    ' Native objects give their CDB size through FWDimension.
                    objDim += CShort(CType(oNativeObj, AppObject).FWDimension.CDB)
                ElseIf TypeOf oApp Is MacroObject Then
                    Dim oBlkObj As MacroObject = CType(oApp, MacroObject)
                    objDim += oBlkObj.CalculateDimension(eFWDBType.CDB)
                End If
            Next

            ' pCalculateObjs returns a Short that is narrowed to the Byte parameter, which throws
            ' OverflowException above 255 objects.
            sOBJsTable = Me.pExportHeaderObjects( _
                                pCalculateObjs(objs), _
                                objDim)

            Return String.Format("{0}{1}", _
                                    sOBJsTable, _
                                    objsExport.ToString)
        Else
            ' With no objects, the header holds a count of 0 and a size of 4.
            Return pExportHeaderObjects(0, objDim)
        End If
    End Function
#End Region

#Region "Private Methods"
    Private Function pCalcChecksum(ByVal sHex As String) As Byte()
        ' Adds the value of each two-character hex byte into a 16-bit sum; "01FF" gives 1 + 255 =
        ' 256.
        Dim snLength As Integer
        Dim snCounter As Integer
        Dim snChecksum As Short

        ' calculate checksum value (16 bit)
        snLength = Len(sHex)
        snCounter = 1
        While snCounter <= snLength
            snChecksum = snChecksum + CShort(CShort(Val("&H" + Mid(sHex, snCounter, 2))) Mod 65536)
            snCounter = snCounter + 2  ' skip to next value
        End While

        Return ExportManager.SwapBytes(System.BitConverter.GetBytes(snChecksum))
    End Function
    ''------------------------------------------------------------------------


    ''------------------------------------------------------------------------
    '      NAME:   pExportNV()
    '
    '      PURPOSE:    Exports network variable
    '
    '      PARAMS:     devNV: device NV to be exported
    '
    '      RETURNS:    HEX value (NV)

    Private Function pExportNV(ByVal devNV As DeviceNV, _
                               ByVal offset As Int16) As String
        ' Six bytes: offset (bytes 0-1), object reference (bytes 2-3), data type factor (byte 4),
        ' and a byte holding the storage flag in bit 0 with the type length shifted left by two.
        Dim abNVs(5) As Byte
        Dim abOffset(1) As Byte
        Dim abObjID(1) As Byte
        Dim bStorage As Byte
        Dim bDataType As Byte
        Dim bTwoBytes As Byte

        abOffset = ExportManager.SwapBytes(System.BitConverter.GetBytes(offset))

        ' Device outputs reference no object and use the factor of their own type.
        If devNV.Direction = eDirection.Output Then
            abObjID(0) = 0
            abObjID(1) = 0
            bStorage = 0
            bDataType = devNV.Type.TypeInfo.Factor
        Else
            ' Other NVs point at the object output that feeds them, and the factor comes from the
            ' type builder for the NV type and source type pair.
            Dim outputSrc As Output = JALBERIO.FX.Objects.Connector.GetOutputSource(devNV)
            Dim oParentObj As AppObject = CType(outputSrc.ContainerObject, AppObject)
            abObjID = ExportManager.BuildItemReference(ExportManager.eRefType.OutputSupply, _
                                           oParentObj.ExecOrder, _
                                           outputSrc.Index)

            bStorage = 1
            bDataType = moTypeBuilder.GetFactor(devNV.Type.NumericID.ToString, outputSrc.TypeID)
        End If

        ' For length 2 and storage 1 this gives 1 Or 8 = 9.
        bTwoBytes = CByte(bStorage Or (CByte(CByte(devNV.Type.Length) << 2)))

        'fill NV
        abOffset.CopyTo(abNVs, 0)
        abObjID.CopyTo(abNVs, 2)
        abNVs(4) = bDataType
        abNVs(5) = bTwoBytes

        Return ExportManager.ByteToHex(abNVs)
    End Function

    Private Function pExportCP(ByVal devCP As DeviceCP, _
                               ByVal offset As Int16) As String
        ' Four bytes: type length, factor, then the 2-byte offset into the CP value area.
        Dim abCP(3) As Byte
        Dim abOffset(1) As Byte

        abCP(0) = CByte(devCP.Type.Length)
        abCP(1) = devCP.Type.TypeInfo.Factor
        abOffset = ExportManager.SwapBytes(System.BitConverter.GetBytes(offset))
        abOffset.CopyTo(abCP, 2)
        Return ExportManager.ByteToHex(abCP)
    End Function

    Private Function pExportHeaderObjects(ByVal btObjsNumber As Byte, _
                                          ByVal snDBSize As Short) As String

        ' Four bytes: a size that includes these 4 header bytes, the object count, and a zero
        ' byte. An object area of 60 bytes gives a size of 64.
        Dim abSize(1) As Byte
        Dim aHeadrObjs(3) As Byte

        abSize = ExportManager.SwapBytes(System.BitConverter.GetBytes(CShort(snDBSize + 4)))
        'import size (2 bytes)
        abSize.CopyTo(aHeadrObjs, 0)
        'import number of objects
        aHeadrObjs(2) = btObjsNumber
        aHeadrObjs(3) = 0

        Return ExportManager.ByteToHex(aHeadrObjs)
    End Function

    Friend Sub pSupplyInputs(ByVal src As ISource, _
                             ByVal refType As ExportManager.eRefType, _
                             ByVal srcIndex As Int16, _
                             ByVal srcSubIndex As Int16, _
                             ByVal factor As Byte)
        ' Writes a source reference into the start of each native input's FWInfo.Raw, and for
        ' extended inputs also writes the factor at byte 2. Inputs on non-native containers are
        ' followed recursively through their own targets with the same reference until native
        ' inputs are reached. Targets that are not Input are ignored.
        Dim abTargetAddress() As Byte

        For Each destination As ITarget In src.Targets
            If TypeOf destination Is Input Then
                Dim inputDestination As Input = CType(destination, Input)
                If TypeOf inputDestination.ContainerObject Is JALBERIO.Common.Objects.INativeObject Then
                    abTargetAddress = ExportManager.BuildItemReference(refType, _
                                                                       srcIndex, _
                                                                       srcSubIndex)

                    abTargetAddress.CopyTo(inputDestination.FWInfo.Raw, 0)

                    If inputDestination.IsExtended Then
                        inputDestination.FWInfo.Raw(2) = factor
                    End If
                Else
                    pSupplyInputs(inputDestination, _
                                  refType, _
                                  srcIndex, _
                                  srcSubIndex, _
                                  factor)
                End If
            End If
        Next
    End Sub
    Private Sub pSupplyWithFields(ByVal devItem As DeviceItem, ByVal refType As ExportManager.eRefType)
        ' Only struct-typed items pass this check. Each connected, typed field gives its targets
        ' the parent's ExportIndex and the field's Offset as sub-index.
        If TypeOf devItem.Type Is StructType Then
            For Each oField As BaseItem In CType(devItem, StructItem).Fields
                If oField.Connected And Not oField.Type Is Nothing Then
                    pSupplyInputs(CType(oField, ISource), _
                                  refType, _
                                  devItem.ExportIndex, _
                                  CType(oField, StructItem).Offset, _
                                  oField.Type.TypeInfo.Factor)
                End If
            Next
        End If
    End Sub
    ''------------------------------------------------------------------------
    Private Function pGetCPFieldValue(ByVal field As BaseItem) As Byte()
        ' Flattens a field recursively. Plain fields convert directly; nested structs fill a
        ' buffer of the struct's length with their subfields back to back, so 1-byte and 3-byte
        ' subfields land at offsets 0 and 1.
        Dim abValue() As Byte
        Dim abTempVal() As Byte
        Dim iIndex As Integer
        If Not TypeOf field.Type Is StructType Then
            Return JALBERIO.Common.Items.Converter.ValueToRaw(field, True)
        Else
            ReDim abValue(field.Type.Length - 1)
            iIndex = 0

            For Each subField As BaseItem In CType(field, StructItem).Fields
                abTempVal = pGetCPFieldValue(subField)

                abTempVal.CopyTo(abValue, iIndex)
                iIndex += subField.Type.Length
            Next
            Return abValue
        End If
    End Function

    ''------------------------------------------------------------------------
    ''      NAME:   pCalculateObjs()
    ''
    ''      PURPOSE:    Calculate number of objects
    ''
    ''      PARAMS:     objs: objects application list
    ''
    ''      RETURNS:    number of objects
    Private Function pCalculateObjs(ByVal objs As AppObjects) As Short
        ' Native objects count as one each, macros add their ObjectsNumber, and other object kinds
        ' are not counted.
        Dim snNatObjs As Short
        For Each oApp As AppObject In objs
            If TypeOf oApp Is NativeObject Then
                snNatObjs += 1
            ElseIf TypeOf oApp Is MacroObject Then
                Dim oBlkObj As MacroObject = CType(oApp, MacroObject)
                snNatObjs += oBlkObj.ObjectsNumber
            End If
        Next

        Return snNatObjs
    End Function
#End Region

End Class
End Namespace
