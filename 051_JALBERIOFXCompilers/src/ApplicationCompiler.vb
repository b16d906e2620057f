' Compiles a device application and its profile into the byte tables of a control database (CDB),
' builds an extended area of nested global areas, and turns the tables into hex text.
' CompileDeviceApplication drives the control part in a fixed order. It first numbers the objects,
' then builds the NV, CP, CP-value and object tables; the NV and CP passes assign export indexes
' that the later passes read. It then builds the pointer and header tables and patches the header
' checksum last. CompileExtendedArea collects optional sub-areas, wraps them in global areas with
' descriptor tables, and adds a descriptors area and an extended header, each with a length and a
' 16-bit additive checksum. Two shared fields carry the type builder and an object counter between
' the helper calls of one compile.
Imports System.Text
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Compilers.Objects
Imports JALBERIO.FX.Compilers.Objects.Interfaces
Imports JALBERIO.FX.Compilers.BACnet
Imports JALBERIO.FX.Profiles.BACnet
Imports JALBERIO.FX.AddressBooks
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Trends

Namespace JALBERIO.FX.Compilers

    ''' <summary>
    ''' Every member is Shared, so callers use the class without instances; the only state is the
    ''' two shared fields written while a control area is compiled.
    ''' </summary>
    Public Class ApplicationCompiler

        ''' <summary>
        ''' Each checksum adds one byte at a time and takes the remainder modulo this value, so the
        ''' result stays in 0..65535 and fits a UInt16; for example a running sum of 65530 plus a
        ''' byte of 10 becomes 4.
        ''' </summary>
        Const MAX_DIM_CHK As Integer = 65536          ' rollover value for the checksum
        Const START_EXEC_ORDER As Int32 = 0
        ''' <summary>
        ''' CompileExtendedArea reads only the device application at this index of the application's
        ''' list.
        ''' </summary>
        Const MAIN_DEVICE_APPLICATION_INDEX As Integer = 0

        ' CDB Control App Area
        Const DIM_HEADER As Integer = &H14
        ''' <summary>
        ''' CompileHeader uses DIM_CDB_CLASS_ID for both the two leading bytes and the name pointer,
        ''' DIM_CDB_CUST_ID for the family identifier, DIM_CDB_APP_ID for the revision pointer and
        ''' DIM_CDB_PROGRAM_ID for the address pointer; 2+2+2+2+4+8 adds up to 20, which is
        ''' DIM_HEADER.
        ''' </summary>
        Const DIM_CDB_SIZE As Integer = 2
        Const DIM_CHECKSUM As Integer = 2
        Const DIM_CDB_CLASS_ID As Integer = 2
        Const DIM_CDB_CUST_ID As Integer = 2
        Const DIM_CDB_APP_ID As Integer = 4
        Const DIM_CDB_PROGRAM_ID As Integer = 8
        ''' <summary>
        ''' CompilePointers writes 16-bit offsets at bytes 0, 2, 4 and 10 of this 14-byte table, and
        ''' the other bytes stay zero.
        ''' </summary>
        Const DIM_CDB_PTR As Integer = 14

        ' CDB Extended App Area
        Const EXTENDED_AREA_ID As Int16 = &H3C
        ''' <summary>
        ''' These IDs go to the constructors of the descriptors area and of the fixed and variable
        ''' global areas; the extended area gets EXTENDED_AREA_ID.
        ''' </summary>
        Const GLOBAL_DESCRIPTORS_AREA_ID As Int16 = &H3D
        Const GLOBAL_FIXED_AREA_ID As Int16 = &H3E
        Const GLOBAL_VARIABLE_AREA_ID As Int16 = &H3F
        Const DIM_PARAGRAPH_SIZE As Integer = &H4
        Const DIM_NUM_OF_DESCRIPTORS As Integer = &H1
        Const DIM_DESCRIPTORS_TYPE As Integer = &H1
        ''' <summary>
        ''' Each 10-byte descriptor has an ID byte, its own size in byte 1, a 4-byte area length
        ''' from byte 2 and a 4-byte area offset from byte 6, which matches DIM_AREA_SIZE and
        ''' DIM_AREA_OFFSET.
        ''' </summary>
        Const DIM_DESCRIPTOR As Integer = &HA
        Const DIM_AREA_SIZE As Integer = &H4
        Const DIM_AREA_OFFSET As Integer = &H4

        ' Objects Table
        Const DIM_CDB_OBJ_HEADER As Integer = 3

        ' Control App Area Tables
        Const CONTROL_APP_AREA As String = "Control Application Area"
        ''' <summary>
        ''' SerializeControlAppArea selects tables by these descriptions, and CalculateChecksum uses
        ''' CP_VALUE_TABLE to leave that table out. Changing a string therefore changes both the
        ''' serialized output and the checksum.
        ''' </summary>
        Const HEADER_TABLE As String = "Header Table"
        Const POINTERS_TABLE As String = "Pointers Table"
        Const OBJECT_TABLE As String = "Objects Table"
        Const NV_TABLE As String = "NVs Descriptor Table"
        Const CPs_TABLE As String = "CPs description Table"
        Const CP_VALUE_TABLE As String = "CP Values Table"

        ''' <summary>
        ''' _compileObjects picks a specialised ObjectCompiler by matching an object's SwID against
        ''' these values; any other SwID gets NativeObjectCompiler.
        ''' </summary>
        Const SW_ID_OBJ_MACRO As String = "O_Macro"
        Const SW_ID_OBJ_PLC As String = "O_plc_id"
        Const SW_ID_OBJ_XT_XP As String = "O_XT9100_id"
        Const SW_ID_OBJ_GATEWAY As String = "O_gateway_id"
        Const SW_ID_OBJ_NRMSens As String = "O_NRMSens_id"

        ' Input of the Combo Box just to build the Hardware Ref
        Const ID_OBJ_HARDWARE As String = "HwObject"

        ''' <summary>
        ''' This is the running total for the recursion in _calculateObjsNum. _compileObjects sets
        ''' it to zero right before counting, so its value only means something straight after that
        ''' call.
        ''' </summary>
        Private Shared iNumObj As Integer

        ' If not defined, the Export must fail
        Private Shared _oTypeBuilder As TypeBuilderEx

        ''' <summary>
        ''' The result is the joined hex text of the header, pointer, object, NV, CP and CP-value
        ''' tables that CompileDeviceApplication builds.
        ''' </summary>
        Public Shared Function ExportDeviceApplication(ByVal typeBuilder As TypeBuilderEx, ByVal devApp As DeviceApplication) As String
            Dim sb As New StringBuilder
            Dim contorAppArea As ControlApplicationArea

            contorAppArea = ApplicationCompiler.CompileDeviceApplication(typeBuilder, devApp)
            ExportDeviceApplication = ApplicationCompiler.SerializeControlAppArea(contorAppArea)
        End Function

        ''' <summary>
        ''' The order of steps matters. CompileNVs and CompileCPs set each item's ExportIndex, which
        ''' CompileCPValues uses to order values and CompileObjects uses to write input references.
        ''' SetObjectsExecOrder must run before CompileObjects so output references carry final exec
        ''' orders. The pointer and header tables need the finished table lengths, and the checksum
        ''' comes last because it covers every table already added.
        ''' </summary>
        Public Shared Function CompileDeviceApplication(ByVal typeBuilder As TypeBuilderEx, ByVal devApp As DeviceApplication) As ControlApplicationArea
            Dim cpTable As CDBApplicationTable
            Dim cpValuesTable As CDBCpValueTable
            Dim ContAppArea As ControlApplicationArea
            Dim headerTable As CDBHeaderTable
            Dim ntTable As CDBApplicationTable
            Dim objsTable As CDBApplicationTable
            Dim pointersTable As CDBApplicationTable
            Dim tableSize As Short
            Dim bytTabSize As Short = 0

            ' _CompileNV reads the factor for output NVs from this shared builder, so it has to be
            ' set before CompileNVs runs.
            _oTypeBuilder = typeBuilder
            Dim appObjs As AppObjects = devApp.AppObjects
            ' Native objects are numbered depth-first from zero; bytTabSize is passed ByRef and
            ' ends one past the last number given out.
            SetObjectsExecOrder(appObjs, bytTabSize)
            ContAppArea = New ControlApplicationArea(-1, CONTROL_APP_AREA)

            'NVs Table
            ntTable = CompileNVs(devApp.Profile)
            ContAppArea.AddTable(ntTable.Area, ntTable.Description, eCDBApplicationTable.NVsTable)

            'CPs Table
            cpTable = CompileCPs(devApp.Profile)
            ContAppArea.AddTable(cpTable.Area, cpTable.Description, eCDBApplicationTable.CPsTable)

            'CpValues Table
            cpValuesTable = CompileCPValues(CType(devApp.Profile, DeviceProfile))
            If (Not cpValuesTable Is Nothing) Then
                ContAppArea.AddTable(cpValuesTable.Area, cpValuesTable.Description, eCDBApplicationTable.CPsValuesTable)
            End If

            ' Objects table
            objsTable = CompileObjects(devApp.Profile, devApp.AppObjects)
            ContAppArea.AddTable(objsTable.Area, objsTable.Description, eCDBApplicationTable.ObjectsTable)

            ' Build the pointers table
            pointersTable = CompilePointers(objsTable, ntTable, cpTable, cpValuesTable)
            ' The size passed to the header next adds only the objects, NV and CP tables. The
            ' family ID is read as hex text through Val with an &H prefix, so "1A" becomes 26.
            ContAppArea.AddTable(pointersTable.Area, pointersTable.Description, eCDBApplicationTable.StandalonePointers)

            ' Calculate total table size
            tableSize = _TablesSize(objsTable, ntTable, cpTable)

            ' Build Header
            headerTable = CompileHeader(tableSize, CShort(Val("&H" + devApp.Device.FamilyID)))
            ' The header must be in the table list before the checksum is taken, because
            ' CalculateChecksum includes its bytes after the first two; the sum is then passed to
            ' the header's UpdateChecksum.
            ContAppArea.AddTable(headerTable.Area, headerTable.Description, eCDBApplicationTable.StandaloneHeader)

            'Header checksum definition
            headerTable.UpdateChecksum(CalculateChecksum(ContAppArea))

            CompileDeviceApplication = ContAppArea
        End Function

        ''' <summary>
        ''' ID               size          (byte)
        ''' 0x02             2 byte        Control Area Data Base Length
        ''' 0x04             2 byte        Device Family Identifier
        ''' 0x06             2 byte        Application Name Pointer
        ''' 0x08             4 byte        Application Revision Pointer
        ''' 0x0C             8 byte        Application Address Pointer
        ''' </summary>
        Public Shared Function CompileHeader(ByVal snCDBTabSize As Short, ByVal snDeviceID As Short) As CDBHeaderTable
            ' The 20-byte buffer starts as zeros. Bytes 0-1 are only skipped, using the width of
            ' bytRevLevel, and the name, revision and address pointers are all written as zero.
            Dim bytHeader(DIM_HEADER - 1) As Byte
            Dim bytRevLevel(DIM_CDB_CLASS_ID - 1) As Byte
            Dim bytCDBLen(DIM_CDB_SIZE - 1) As Byte
            Dim bytDeviceID(DIM_CDB_CUST_ID - 1) As Byte
            Dim bytAppnNamePtr(DIM_CDB_CLASS_ID - 1) As Byte
            Dim bytAppnRevPtr(DIM_CDB_APP_ID - 1) As Byte
            Dim bytAppnAddPtr(DIM_CDB_PROGRAM_ID - 1) As Byte
            Dim bytCDB As Short
            Dim cdbHeader As CDBHeaderTable
            Dim iIndex As Integer

            ' Calculate the CDB length
            bytCDB = 34 + snCDBTabSize - DIM_CDB_SIZE

            ' The length just computed is 34 plus the table sizes, minus the 2 bytes of the length
            ' field itself; for example, tables totalling 100 bytes give 132. bytCDB is a Short,
            ' so the sum must stay at or below 32767.
            bytCDBLen = ExportManager.SwapBytes(BitConverter.GetBytes(bytCDB))
            bytDeviceID = ExportManager.SwapBytes(BitConverter.GetBytes(snDeviceID))
            bytAppnNamePtr = ExportManager.SwapBytes(BitConverter.GetBytes(CShort(0)))
            ' GetBytes on an Integer 0 and on a Long 0 gives 4 and 8 bytes, which matches the
            ' widths of the revision and address pointers.
            bytAppnRevPtr = ExportManager.SwapBytes(BitConverter.GetBytes(0))
            bytAppnAddPtr = ExportManager.SwapBytes(BitConverter.GetBytes(0L))

            ' The write position moves forward by each field's width: length at 2, family at 4,
            ' name pointer at 6, revision pointer at 8 and address pointer at 12, ending at 20.
            iIndex = 0
            iIndex += bytRevLevel.Length
            bytCDBLen.CopyTo(bytHeader, iIndex)
            iIndex += bytCDBLen.Length
            bytDeviceID.CopyTo(bytHeader, iIndex)
            iIndex += bytDeviceID.Length
            bytAppnNamePtr.CopyTo(bytHeader, iIndex)
            iIndex += bytAppnNamePtr.Length
            bytAppnRevPtr.CopyTo(bytHeader, iIndex)
            iIndex += bytAppnRevPtr.Length
            bytAppnAddPtr.CopyTo(bytHeader, iIndex)

            cdbHeader = New CDBHeaderTable(bytHeader, -1, HEADER_TABLE, eCDBApplicationTable.StandaloneHeader)
            Return cdbHeader
        End Function

        ''' <summary>
        ''' Each entry is a running offset from the start of the CDB: the objects table, then NVs
        ''' after the objects, then CPs after the NVs, and at byte 10 the CP values after the CPs.
        ''' For example, tables of 50, 20 and 10 bytes give 34, 84, 104 and 114.
        ''' </summary>
        Public Shared Function CompilePointers(ByVal objTable As CDBApplicationTable, ByVal nvTable As CDBApplicationTable, _
            ByVal cpTable As CDBApplicationTable, ByVal cpValTable As CDBCpValueTable) As CDBApplicationTable

            Dim bytCDBPtr(DIM_CDB_PTR - 1) As Byte
            Dim bytPtr As Byte()
            Dim pointersTable As CDBApplicationTable
            Dim bytTableLength As Integer

            ' 34 equals DIM_HEADER (20) plus DIM_CDB_PTR (14). SerializeControlAppArea writes
            ' those two tables ahead of the objects table, so this is where the objects table
            ' starts.
            bytTableLength = 34
            ' Convert.ToUInt16 throws OverflowException if a running offset goes past 65535.
            bytPtr = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(bytTableLength)))
            bytPtr.CopyTo(bytCDBPtr, 0)

            bytTableLength += objTable.Area.Length
            bytPtr = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(bytTableLength)))
            bytPtr.CopyTo(bytCDBPtr, 2)

            bytTableLength += nvTable.Area.Length
            bytPtr = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(bytTableLength)))
            bytPtr.CopyTo(bytCDBPtr, 4)

            ' The CP table length is added only inside this branch. The offset written at byte 10
            ' is the start of the CP-values table, which exists only when the CP type lengths add
            ' up to more than zero.
            If (Not cpValTable Is Nothing) Then
                bytTableLength += cpTable.Area.Length
                bytPtr = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(bytTableLength)))
                bytPtr.CopyTo(bytCDBPtr, 10)
            End If

            pointersTable = New CDBApplicationTable(bytCDBPtr, -1, POINTERS_TABLE, eCDBApplicationTable.StandalonePointers)
            Return pointersTable
        End Function

        ''' <summary>
        ''' The table is a 2-byte header (zero, then the total NV count) followed by 6-byte entries.
        ''' The buffer has room for every NV, but only connected NVs with a type get an entry, so
        ''' unused entries at the end stay zero. Every NV is given an ExportIndex: 0, 1, 2 and so on
        ''' for compiled NVs in list order, and -1 for skipped ones. CByte throws if there are more
        ''' than 255 NVs.
        ''' </summary>
        Public Shared Function CompileNVs(ByVal profile As DeviceProfile) As CDBApplicationTable
            Dim bytItem() As Byte
            Dim bytHeader(1) As Byte
            Dim bytTable() As Byte = Nothing
            Dim ntTable As CDBApplicationTable
            Dim iNumOfItems As Integer = 0
            Dim shCurrReadNVIndex, shCurrWriteNVIndex, shExportIndex, i As Short
            Dim iCurrTableDimension As Integer
            Dim ndeNV As DeviceNV

            If (Not profile Is Nothing AndAlso Not profile.NVs Is Nothing) Then
                iNumOfItems = profile.NVs.Count
            End If

            iCurrTableDimension = 2 + (iNumOfItems * 6)
            ReDim bytTable(iCurrTableDimension - 1)

            ' Build Table Header
            bytHeader(0) = 0
            If (Not profile Is Nothing AndAlso Not profile.NVs Is Nothing) Then
                bytHeader(1) = CByte(profile.NVs.Count)
            Else
                bytHeader(1) = 0
            End If
            bytHeader.CopyTo(bytTable, 0)
            i = 2

            If (Not profile Is Nothing AndAlso Not profile.NVs Is Nothing) Then
                shExportIndex = 0
                For Each ndeNV In profile.NVs
                    ' And does not short-circuit, so IsConnected is read even when Type is
                    ' Nothing; an entry is written only when both conditions hold.
                    If Not ndeNV.Type Is Nothing And ndeNV.IsConnected Then
                        ' Input and output NVs keep separate offset sequences. For example, inputs
                        ' of length 2 and 4 get offsets 0 and 2, while a length-1 output listed
                        ' between them gets offset 0 in the output sequence.
                        If ndeNV.Direction = eDirection.Input Then
                            bytItem = _CompileNV(ndeNV, shCurrReadNVIndex)
                            bytItem.CopyTo(bytTable, i)
                            shCurrReadNVIndex += CShort(ndeNV.Type.Length)
                            i += 6
                        Else
                            bytItem = _CompileNV(ndeNV, shCurrWriteNVIndex)
                            bytItem.CopyTo(bytTable, i)
                            shCurrWriteNVIndex += CShort(ndeNV.Type.Length)
                            i += 6
                        End If
                        ' ExportIndex counts entries of both directions together, so it equals the
                        ' entry's position in the table; _fillUpObjInputs later writes it into
                        ' connected inputs.
                        ndeNV.ExportIndex = shExportIndex
                        shExportIndex += 1
                    Else
                        ndeNV.ExportIndex = -1
                    End If
                Next
            End If

            ntTable = New CDBApplicationTable(bytTable, -1, NV_TABLE, eCDBApplicationTable.NVsTable)
            Return ntTable
        End Function

        ''' <summary>
        ''' The layout matches the NV table but uses 4-byte entries built by _comppileCP. Only
        ''' connected CPs get an entry and the next ExportIndex; the others get -1. Each offset is
        ''' the sum of the type lengths of the connected CPs before it, so connected CPs of length
        ''' 2, 4 and 1 get offsets 0, 2 and 6.
        ''' </summary>
        Public Shared Function CompileCPs(ByVal profile As DeviceProfile) As CDBApplicationTable
            Dim cpItem() As Byte
            Dim bytHeader(1) As Byte
            Dim bytTable() As Byte = Nothing
            Dim cpTable As CDBApplicationTable
            Dim iNumOfItems As Integer = 0
            Dim shCurrDim, shExportIndex, i As Short
            Dim iCurrTableDimension As Integer
            Dim ndeCP As DeviceCP

            If (Not profile Is Nothing AndAlso Not profile.CPs Is Nothing) Then
                iNumOfItems = profile.CPs.Count
            End If

            iCurrTableDimension = 2 + (iNumOfItems * 4)
            ReDim bytTable(iCurrTableDimension - 1)

            ' Build Table Header
            bytHeader(0) = 0
            If (Not profile Is Nothing AndAlso Not profile.CPs Is Nothing) Then
                bytHeader(1) = CByte(profile.CPs.Count)
            Else
                bytHeader(1) = 0
            End If
            bytHeader.CopyTo(bytTable, 0)
            i = 2

            If (Not profile Is Nothing AndAlso Not profile.CPs Is Nothing) Then
                shExportIndex = 0
                For Each ndeCP In profile.CPs
                    If ndeCP.IsConnected Then
                        cpItem = _comppileCP(ndeCP, shCurrDim)
                        cpItem.CopyTo(bytTable, i)
                        shCurrDim += CShort(ndeCP.Type.Length)
                        i += 4
                        ndeCP.ExportIndex = shExportIndex
                        shExportIndex += 1
                    Else
                        ndeCP.ExportIndex = -1
                    End If
                Next
            End If

            cpTable = New CDBApplicationTable(bytTable, -1, CPs_TABLE, eCDBApplicationTable.CPsTable)
            Return cpTable
        End Function

        ''' <summary>
        ''' Source references are first written into the firmware info of every connected
        ''' native-object input, and only then are the objects compiled. This depends on ExportIndex
        ''' from CompileNVs and CompileCPs and on ExecOrder from SetObjectsExecOrder.
        ''' </summary>
        Public Shared Function CompileObjects(ByVal devProf As DeviceProfile, appObjs As AppObjects) As CDBApplicationTable
            Dim ObjsTab As CDBApplicationTable = Nothing
            Dim objItem() As Byte

            _fillUpObjInputs(appObjs, devProf)
            objItem = _compileObjects(appObjs)

            ObjsTab = New CDBApplicationTable(objItem, -1, OBJECT_TABLE, eCDBApplicationTable.ObjectsTable)
            CompileObjects = ObjsTab
        End Function

        ''' <summary>
        ''' Accepts the common profile interface and casts it; CType throws InvalidCastException if
        ''' the object is not a DeviceProfile.
        ''' </summary>
        Public Shared Function CompileCPValues(ByVal profile As JALBERIO.Common.Application.IDeviceProfile) As CDBCpValueTable
            Return CompileCPValues(CType(profile, DeviceProfile))
        End Function

        ''' <summary>
        ''' The raw default values of the CPs are joined in ExportIndex order, and struct CPs are
        ''' written field by field through _getCPFieldValue. The buffer size comes from
        ''' _getTableSize, which adds the type length of every CP, connected or not. Returns Nothing
        ''' when that size is zero or the profile is Nothing.
        ''' </summary>
        Public Shared Function CompileCPValues(ByVal profile As DeviceProfile) As CDBCpValueTable
            Dim cpItem() As Byte
            Dim bytTable() As Byte
            Dim cpValsTab As CDBCpValueTable = Nothing
            Dim shTableSize As Short
            Dim iCurrDim As Integer
            Dim cp, devCp As DeviceCP
            Dim vItem As BaseItem
            Dim devCps() As DeviceCP

            shTableSize = _getTableSize(profile, eCDBApplicationTable.CPsValuesTable)

            If shTableSize > 0 Then
                iCurrDim = 0
                ' devCps is indexed by ExportIndex, so this must run after CompileCPs. Since the
                ' indexes run from 0 to n-1 over connected CPs, trimming to the count keeps
                ' exactly those: five CPs with indexes 0, -1, 1, -1, 2 give three slots. With no
                ' connected CP the array becomes empty and the table stays all zeros.
                ReDim devCps(profile.CPs.Count - 1)
                For Each cp In profile.CPs
                    If cp.ExportIndex <> -1 Then
                        devCps(cp.ExportIndex) = cp
                        iCurrDim += 1
                    End If
                Next
                ReDim Preserve devCps(iCurrDim - 1)

                ReDim bytTable(shTableSize - 1)
                iCurrDim = 0

                For Each devCp In devCps
                    ' iCurrDim is now the byte position; each CP's bytes follow the previous CP's
                    ' directly, with no padding between them.
                    If Not TypeOf devCp.Type Is StructType Then
                        cpItem = Converter.ValueToRaw(devCp, True)
                        cpItem.CopyTo(bytTable, iCurrDim)
                        iCurrDim += devCp.Type.Length
                    Else
                        ' I campi delle Struct vengono compilati singolarmente, in sequenza.
                        For Each vItem In CType(devCp, StructItem).Fields
                            cpItem = _getCPFieldValue(vItem)
                            cpItem.CopyTo(bytTable, iCurrDim)
                            iCurrDim += vItem.Type.Length
                        Next
                    End If
                Next

                cpValsTab = New CDBCpValueTable(bytTable, -1, CP_VALUE_TABLE, eCDBApplicationTable.CPsValuesTable)
            End If

            Return cpValsTab
        End Function

        ''' <summary>
        ''' Unlike CompileCPValues, this picks CPs by IsExported, walks them in profile order and
        ''' returns hex text. It returns Nothing when there is no profile, no CP list or an empty
        ''' list, but an empty string when CPs exist and none is exported.
        ''' </summary>
        Public Shared Function ExportCPValues(ByVal profile As DeviceProfile) As String
            Dim byCpItem() As Byte
            Dim sb As New System.Text.StringBuilder
            Dim cp As DeviceCP
            Dim vItem As BaseItem
            Dim sTmp As String

            If (Not profile Is Nothing AndAlso Not profile.CPs Is Nothing) Then
                For Each cp In profile.CPs
                    If cp.IsExported Then
                        If Not TypeOf cp.Type Is StructType Then
                            byCpItem = Converter.ValueToRaw(cp, True)
                            sTmp = ExportManager.ByteToHex(byCpItem)
                            sb.Append(sTmp)
                        Else
                            ' I campi delle Struct vengono compilati singolarmente, in sequenza.
                            For Each vItem In CType(cp, StructItem).Fields
                                byCpItem = _getCPFieldValue(vItem)
                                sTmp = ExportManager.ByteToHex(byCpItem)
                                sb.Append(sTmp)
                            Next
                        End If
                    End If
                Next

                If (profile.CPs.Count > 0) Then
                    Return sb.ToString
                End If
            End If

            Return Nothing
        End Function

        ' Build/Compile the Extended Area
        Public Shared Function CompileExtendedArea(ByVal compilingInfo As CompileDictionary, ByVal application As JALBERIO.FX.Applications.Application, ByVal typeBuilder As TypeBuilderEx, ByVal objsInfo As List(Of IObjectCompilingInfo), ByVal n2TableStream As String) As ExtendedArea
            Dim intAreaIndex As Integer
            Dim shNumGloblAreaType As Integer
            Dim GlobalAreaTypes As Integer
            Dim GlblVarArea As GlobalArea() = Nothing
            Dim VarGlblAreas As CDBArea() = Nothing
            Dim FixGlblAreas As CDBArea() = Nothing
            Dim DeviceApp As DeviceApplication
            Dim srcProfile As Profiles.BACnet.Interfaces.IBACnetProfile = Nothing
            Dim sMsg As System.Text.StringBuilder
            Dim sMstpMsg As System.Text.StringBuilder
            Dim bNetArea As BACnetArea = Nothing
            Dim bCompiler As BACnetCompiler
            Dim bManager As BACnetCompilerManager
            Dim sAddressBook As AddressBook
            Dim dev As Device
            Dim dbServices As IntermediateDBServicesCompiler
            Dim devServices As Services.Services
            Dim smsDbArea As SmsArea = Nothing
            Dim trdEvent As JALBERIO.FX.Events.TrendEvent
            Dim eventNotificationTag As JALBERIO.FX.Events.NotificationTags
            Dim events As EventsCollection
            Dim evtArea As EventsArea = Nothing
            Dim trends As TrendsCollection
            Dim trdCompiler As TrendsCompiler
            Dim trdArea As TrendsArea = Nothing
            Dim vavTestingArea As CDBArea = Nothing
            Dim resources As HWResources
            Dim opResArea As HWResourcesArea = Nothing
            Dim n2Table As CDBArea = Nothing
            Dim TestingCompiler As JALBERIO.FX.Compilers.Objects.Interfaces.IBoxFlowTestCompiler
            Dim ExtendedApplicationArea As ExtendedArea = Nothing
            Dim GobalDescriptorsArea As GlobalDescriptorsArea = Nothing

            ' -1 means none yet; each built sub-area adds one, so a final value k needs k+1 slots,
            ' which the ReDim upper bounds below provide.
            GlobalAreaTypes = -1
            shNumGloblAreaType = -1
            intAreaIndex = -1

            With application
                ' Only the main device application is read. A network profile's protocol profile
                ' is cast to the BACnet interface, which throws InvalidCastException if it is of
                ' another kind.
                DeviceApp = .DeviceApplications(MAIN_DEVICE_APPLICATION_INDEX)
                sAddressBook = .AddressBook
                If Not .NetworkProfile Is Nothing Then
                    srcProfile = CType(.NetworkProfile.ProtocolProfile, Profiles.BACnet.Interfaces.IBACnetProfile)
                End If
            End With

            With DeviceApp
                dev = .Device
                ' Events and trends are copied into new collections only when the lists are
                ' non-empty, so an empty list leaves the variable Nothing and that sub-area is
                ' skipped.
                If .Events.Count > 0 Then
                    events = New EventsCollection
                    For Each evt As BaseEvent In .Events
                        events.Add(evt)
                    Next
                End If
                If .TrendContainer.Trends.Count > 0 Then
                    trends = New TrendsCollection
                    For Each trd As Trend In .TrendContainer.Trends
                        trends.Add(trd)
                    Next
                End If
                ' The trend event and the device services are read even without trends, because
                ' the SMS compiler below also takes them.
                trdEvent = .TrendContainer.TrendEvent
                devServices = dev.SupportedServices
                resources = dev.SupportedHwResources
            End With

            ' Intermediate DataBase Area
            If Not events Is Nothing Then
                evtArea = EventsCompiler.CompileEvents(compilingInfo, events)
                GlobalAreaTypes += 1
            End If

            If Not trends Is Nothing Then
                trdCompiler = New IntermediateDBTrendsCompiler(compilingInfo, typeBuilder, trends, trdEvent, devServices)
                trdArea = trdCompiler.CompileTrends
                GlobalAreaTypes += 1
                shNumGloblAreaType += 1
            End If

            If Not sAddressBook Is Nothing Then
                ' The device parsed its NotificationTags node into DefaultNotificationTags; no node
                ' gives no tags.
                eventNotificationTag = New JALBERIO.FX.Events.NotificationTags
                If dev.DefaultNotificationTags IsNot Nothing Then
                    For Each tag As JALBERIO.FX.Events.NotificationTag In dev.DefaultNotificationTags
                        eventNotificationTag.Add(tag)
                    Next
                End If
                ' events is still Nothing here when the device application has no events.
                dbServices = New IntermediateDBServicesCompiler(devServices, events, trdEvent)
                smsDbArea = dbServices.CompileSmsArea(sAddressBook, eventNotificationTag)
                GlobalAreaTypes += 1
                shNumGloblAreaType += 1
            End If

            If Not resources Is Nothing Then
                opResArea = ResourcesCompiler.CompileResources(resources)
                GlobalAreaTypes += 1
                shNumGloblAreaType += 1
            End If

            ' Table containing the 7500 inputs, it comes from IO Rack
            ' Connections[5 bytes- lenght=1]{(Int16) first dev src index, (Int16) prog src index, (byte) Master/Slave device Index}
            If n2TableStream <> "" Then
                ' The hex text becomes bytes wrapped as its own area. Like events, it is counted
                ' only in GlobalAreaTypes, so it goes into VarGlblAreas and not into FixGlblAreas.
                n2Table = New CDBArea(ExportManager.HexToByte(n2TableStream), &H4C, "N2Table")
                GlobalAreaTypes += 1
            End If

            ' BACnet Area
            If Not srcProfile Is Nothing Then
                sMsg = New System.Text.StringBuilder
                sMstpMsg = New System.Text.StringBuilder
                bManager = New BACnetCompilerManager
                bCompiler = New Compilers.BACnet.BACnetCompiler

                ' Compile fills sMsg and sMstpMsg with hex text, which becomes the two tables of
                ' the BACnet area in that order.
                bCompiler.Compile(bManager.BuildCompilingInfo(srcProfile, compilingInfo, typeBuilder), False, sMsg, sMstpMsg)
                bNetArea = New BACnetArea(77, "BACnet Area")
                bNetArea.AddTable(New CDBBACnetTable(ExportManager.HexToByte(sMsg.ToString), -1, "", eCDBBACnetTable.BACnet))
                bNetArea.AddTable(New CDBBACnetTable(ExportManager.HexToByte(sMstpMsg.ToString), -1, "", eCDBBACnetTable.BACnetMstp))
                GlobalAreaTypes += 1
                shNumGloblAreaType += 1
            End If

            ' VAVTestingArea
            If Not objsInfo Is Nothing Then
                TestingCompiler = New Objects.BoxFlowTestCompiler(typeBuilder)
                ' The compiled box-flow test bytes become one area, counted only in
                ' GlobalAreaTypes.
                vavTestingArea = New CDBArea(TestingCompiler.Compile(objsInfo), 78, "VAVTestingArea")
                GlobalAreaTypes += 1
            End If

            ' Each list that has entries adds one slot to GlblVarArea, so it ends up with one or
            ' two global areas. With only events built, VarGlblAreas has one slot, FixGlblAreas
            ' stays Nothing and GlblVarArea has one slot.
            If GlobalAreaTypes > -1 Then
                ReDim VarGlblAreas(GlobalAreaTypes)
                intAreaIndex += 1
            End If

            If shNumGloblAreaType > -1 Then
                ReDim FixGlblAreas(shNumGloblAreaType)
                intAreaIndex += 1
            End If

            If intAreaIndex > -1 Then
                ReDim GlblVarArea(intAreaIndex)
            End If

            ' The counters restart at zero as write positions. The fill order (events, trends,
            ' SMS, resources, N2, BACnet, test) sets the order of the sub-areas and so their
            ' descriptor offsets.
            GlobalAreaTypes = 0
            shNumGloblAreaType = 0
            intAreaIndex = 0

            If Not evtArea Is Nothing Then
                VarGlblAreas(GlobalAreaTypes) = evtArea
                GlobalAreaTypes += 1
            End If

            If Not trdArea Is Nothing Then
                VarGlblAreas(GlobalAreaTypes) = trdArea
                FixGlblAreas(shNumGloblAreaType) = trdArea
                GlobalAreaTypes += 1
                shNumGloblAreaType += 1
            End If

            If Not smsDbArea Is Nothing Then
                VarGlblAreas(GlobalAreaTypes) = smsDbArea
                FixGlblAreas(shNumGloblAreaType) = smsDbArea
                GlobalAreaTypes += 1
                shNumGloblAreaType += 1
            End If

            If Not opResArea Is Nothing Then
                VarGlblAreas(GlobalAreaTypes) = opResArea
                FixGlblAreas(shNumGloblAreaType) = opResArea
                GlobalAreaTypes += 1
                shNumGloblAreaType += 1
            End If

            If Not n2Table Is Nothing Then
                VarGlblAreas(GlobalAreaTypes) = n2Table
                GlobalAreaTypes += 1
            End If

            If Not bNetArea Is Nothing Then
                VarGlblAreas(GlobalAreaTypes) = bNetArea
                FixGlblAreas(shNumGloblAreaType) = bNetArea
                GlobalAreaTypes += 1
                shNumGloblAreaType += 1
            End If

            If Not vavTestingArea Is Nothing Then
                ' This is the last possible slot in its list, so no increment follows.
                VarGlblAreas(GlobalAreaTypes) = vavTestingArea
            End If

            If Not VarGlblAreas Is Nothing Then
                ' The first list is compiled with eAreaType.Fixed_Area, which selects
                ' GLOBAL_FIXED_AREA_ID and the matching byte view of each sub-area; it takes index
                ' 0.
                GlblVarArea(intAreaIndex) = CompileGlobalArea(VarGlblAreas, eAreaType.Fixed_Area)
                intAreaIndex += 1
            End If

            If Not FixGlblAreas Is Nothing Then
                ' The second list is compiled with Variable_Area and takes the next index, which
                ' is 1 when the first list exists and 0 otherwise.
                GlblVarArea(intAreaIndex) = CompileGlobalArea(FixGlblAreas, eAreaType.Variable_Area)
            End If

            If Not GlblVarArea Is Nothing Then
                ' The descriptors area records each global area's length and offset; it is then
                ' placed in front of the global areas under the extended header.
                GobalDescriptorsArea = _compileGlobalDescriptorsArea(GlblVarArea)
            End If

            If Not GobalDescriptorsArea Is Nothing Then
                ExtendedApplicationArea = _compileExtendedApplicationArea(GobalDescriptorsArea, GlblVarArea)
            End If

            CompileExtendedArea = ExtendedApplicationArea
        End Function

        ''' <summary>
        ''' The layout is an 8-byte header (checksum at 0-1, length at 2-5, area count at 6,
        ''' descriptor ID 0 at 7), then one 10-byte descriptor per sub-area, then each sub-area's
        ''' bytes for the chosen type. The header table is added first with zero bytes, and its
        ''' fields are written into bytLocalOffSet once the other tables exist, because the length
        ''' and checksum depend on them.
        ''' </summary>
        Public Shared Function CompileGlobalArea(ByVal areas() As CDBArea, ByVal areaType As eAreaType) As GlobalArea
            Dim bytTableLen(DIM_AREA_SIZE - 1) As Byte
            Dim bytChk(DIM_CHECKSUM - 1) As Byte
            Dim localAreaTables(areas.Length - 1) As CDBTable
            Dim allLocalAreas(areas.Length - 1) As CDBTable
            Dim i, shAreaLen As Integer
            Dim chkGBArea As GlobalArea
            Dim bytLocalOffSet() As Byte
            Dim GlobalDescTable As DescriptorHeaderTable

            If areaType = eAreaType.Fixed_Area Then
                chkGBArea = New GlobalArea(GLOBAL_FIXED_AREA_ID, "GlobalFixedArea")
            Else
                chkGBArea = New GlobalArea(GLOBAL_VARIABLE_AREA_ID, "GlobalVariableArea")
            End If

            ' The length starts at 8 for the header and grows by every descriptor and area; the
            ' stored value leaves out the 2 checksum bytes. For example, two areas of 30 and 40
            ' bytes give 8+20+70 = 98, stored as 96.
            shAreaLen = 8
            ReDim bytLocalOffSet(shAreaLen - 1)
            GlobalDescTable = New DescriptorHeaderTable(bytLocalOffSet, -1, "DescriptorHeader", eCDBApplicationTable.DescriptorHeader)

            chkGBArea.AddTable(GlobalDescTable)

            allLocalAreas = CompileDescriptorsTable(areas, areaType)
            For i = 0 To allLocalAreas.Length - 1
                chkGBArea.AddTable(allLocalAreas(i))
                shAreaLen = shAreaLen + allLocalAreas(i).Area.Length
            Next

            ' The area tables follow the descriptors in the same order, so each descriptor's
            ' offset points at its own area.
            localAreaTables = CompileAreasTable(areas, areaType)
            For i = 0 To localAreaTables.Length - 1
                chkGBArea.AddTable(localAreaTables(i))
                shAreaLen = shAreaLen + localAreaTables(i).Area.Length
            Next

            ' Descriptor ID
            bytLocalOffSet(7) = 0
            ' Number of Areas
            bytLocalOffSet(6) = CByte(areas.Length)

            ' Table length
            bytTableLen = BitConverter.GetBytes(shAreaLen - DIM_CDB_SIZE)
            ExportManager.SwapBytes(bytTableLen).CopyTo(bytLocalOffSet, DIM_CDB_SIZE)

            ' Checksum definition
            bytChk = BitConverter.GetBytes(CalculateChecksum(chkGBArea, GlobalDescTable))
            ' The checksum is taken after the length and count are written, so it covers them;
            ' only the header's own first two bytes are left out.
            ExportManager.SwapBytes(bytChk).CopyTo(bytLocalOffSet, 0)

            CompileGlobalArea = chkGBArea
        End Function

        ''' <summary>
        ''' One 10-byte descriptor is built per global area. Byte 0 is 0 for an area described as
        ''' "GlobalFixedArea" and 1 otherwise, byte 1 is the descriptor size, bytes 2-5 hold the
        ''' area length and bytes 6-9 its offset. Offsets count the 8 header bytes plus all
        ''' descriptors, then the areas before this one; two areas of 100 and 60 bytes get offsets
        ''' 28 and 128.
        ''' </summary>
        Public Shared Function CompileGlobalDescriptorsTable(ByVal globalArea() As CDBArea) As GlobalDescriptorTable()
            Dim bytOffset(3), bytLen(3) As Byte
            Dim bytDescriptor() As Byte
            Dim descriptorsTbls(globalArea.Length - 1) As GlobalDescriptorTable
            Dim iAreaPtr, iAreaLen As Integer
            Dim iHeaderLen As Integer = 8
            Dim descTable As GlobalDescriptorTable
            Dim i As Integer

            iAreaPtr = iHeaderLen + DIM_DESCRIPTOR * globalArea.Length
            For i = 0 To globalArea.Length - 1
                bytDescriptor = New Byte(DIM_DESCRIPTOR - 1) {}
                iAreaLen = globalArea(i).Area.Length
                If globalArea(i).Description = "GlobalFixedArea" Then
                    bytDescriptor(0) = 0
                Else
                    bytDescriptor(0) = 1
                End If
                bytDescriptor(1) = DIM_DESCRIPTOR

                bytLen = BitConverter.GetBytes(iAreaLen)
                ExportManager.SwapBytes(bytLen).CopyTo(bytDescriptor, 2)

                bytOffset = BitConverter.GetBytes(iAreaPtr)
                ExportManager.SwapBytes(bytOffset).CopyTo(bytDescriptor, 6)

                iAreaPtr += iAreaLen
                descTable = New GlobalDescriptorTable(bytDescriptor, -1, "GlobalDescriptor", eCDBApplicationTable.GlobalDescriptor)
                descriptorsTbls(i) = descTable
            Next

            Return descriptorsTbls
        End Function

        ''' <summary>
        ''' Uses the same offset scheme as CompileGlobalDescriptorsTable, counted inside one global
        ''' area. Byte 0 holds the sub-area's FwCode, which CByte rejects above 255, and lengths
        ''' come from the byte view for areaType.
        ''' </summary>
        Public Shared Function CompileDescriptorsTable(ByVal areas() As CDBArea, ByVal areaType As eAreaType) As AreaDescriptorTable()
            Dim bytOffset(3), bytLen(3) As Byte
            Dim bytDescriptor() As Byte
            Dim descriptorsTbls(areas.Length - 1) As AreaDescriptorTable
            Dim iAreaPtr, iAreaLen As Integer
            Dim iHeaderLen As Integer = 8
            Dim descTable As AreaDescriptorTable
            Dim i As Integer

            iAreaPtr = iHeaderLen + DIM_DESCRIPTOR * areas.Length
            For i = 0 To areas.Length - 1
                bytDescriptor = New Byte(DIM_DESCRIPTOR - 1) {}
                iAreaLen = areas(i).Area(areaType).Length
                bytDescriptor(0) = CByte(areas(i).FwCode)
                bytDescriptor(1) = DIM_DESCRIPTOR

                bytLen = BitConverter.GetBytes(iAreaLen)
                ExportManager.SwapBytes(bytLen).CopyTo(bytDescriptor, 2)

                bytOffset = BitConverter.GetBytes(iAreaPtr)
                ExportManager.SwapBytes(bytOffset).CopyTo(bytDescriptor, 6)

                iAreaPtr += iAreaLen
                descTable = New AreaDescriptorTable(bytDescriptor, -1, "AreaDescriptor", eCDBApplicationTable.AreaDescriptor)
                descriptorsTbls(i) = descTable
            Next

            Return descriptorsTbls
        End Function

        ''' <summary>
        ''' Each sub-area's bytes for the given type are wrapped in a table; entries whose bytes are
        ''' Nothing stay Nothing in the returned array.
        ''' </summary>
        Public Shared Function CompileAreasTable(ByVal areas() As CDBArea, ByVal areaType As eAreaType) As CDBTable()
            Dim bytArea() As Byte
            Dim areaTables(areas.Length - 1) As CDBTable
            Dim areaTable As CDBApplicationTable
            Dim i As Integer

            For i = 0 To areas.Length - 1
                bytArea = areas(i).Area(areaType)
                If Not bytArea Is Nothing Then
                    areaTable = New CDBApplicationTable(bytArea, -1, "Area", eCDBApplicationTable.AreaTable)
                    areaTables(i) = areaTable
                End If
            Next

            Return areaTables
        End Function

        ''' <summary>
        ''' Adds every byte of every table modulo 65536. It leaves out the first two bytes of the
        ''' table typed CDBHeaderTable (the length field) and the whole table described as the CP
        ''' value table. For example, header bytes after the first two adding to 300 plus an NV
        ''' table adding to 50 give 350.
        ''' </summary>
        Public Shared Function CalculateChecksum(ByVal contrAppAreas As ControlApplicationArea) As UInt16
            Dim cdbTbl As CDBTable
            Dim iIndex, iChk As Integer
            Dim CDBAreaBytes(), bytItem() As Byte

            CDBAreaBytes = Nothing
            For Each cdbTbl In contrAppAreas.Tables
                If TypeOf cdbTbl Is CDBHeaderTable Then
                    bytItem = cdbTbl.Area
                    ' The upper bound GetLength(0) - 1 - DIM_CDB_SIZE fits a copy that starts two
                    ' bytes in, so a 20-byte header yields 18 bytes.
                    ReDim CDBAreaBytes(bytItem.GetLength(0) - 1 - DIM_CDB_SIZE)
                    Array.Copy(bytItem, DIM_CDB_SIZE, CDBAreaBytes, 0, bytItem.GetLength(0) - DIM_CDB_SIZE)
                Else
                    If cdbTbl.Description = CP_VALUE_TABLE Then
                        CDBAreaBytes = Nothing
                    Else
                        CDBAreaBytes = cdbTbl.Area
                    End If
                End If

                If Not CDBAreaBytes Is Nothing Then
                    For iIndex = 0 To CDBAreaBytes.GetLength(0) - 1
                        iChk += CDBAreaBytes(iIndex)
                        iChk = iChk Mod MAX_DIM_CHK
                    Next
                End If
            Next

            Return CUShort(iChk)
        End Function

        ''' <summary>
        ''' Only the Tool format adds bytes here: every area's bytes, with the HeaderArea's first
        ''' two bytes left out. Export returns 0 without adding anything, and the Intermediate and
        ''' unknown formats show a message box and also return 0.
        ''' </summary>
        Public Shared Function CalculateChecksum(ByVal eCDBFormat As eCDBApplicationFormat, _
            ByVal cdbAreas As List(Of JALBERIO.Common.ICDBArea)) As UInt16
            Dim CDBAreaBytes(), bytItem() As Byte
            Dim iIndex, iChk As Integer
            Dim area As CDBArea
            Dim headerTable As CDBHeaderTable = Nothing

            If eCDBFormat = eCDBApplicationFormat.Export Then
                ' It will get the checksum from the header
            ElseIf eCDBFormat = eCDBApplicationFormat.Tool Then
                For Each area In cdbAreas
                    ' The Header Area is the only one...
                    If TypeOf area Is HeaderArea Then
                        bytItem = area.Area
                        ' Il CDBSize 2 bytes non fa parte della checksum tool
                        ReDim CDBAreaBytes(bytItem.GetLength(0) - 1 - DIM_CDB_SIZE)
                        Array.Copy(bytItem, DIM_CDB_SIZE, CDBAreaBytes, 0, bytItem.GetLength(0) - DIM_CDB_SIZE)
                    Else
                        CDBAreaBytes = area.Area
                    End If

                    If Not CDBAreaBytes Is Nothing Then
                        For iIndex = 0 To CDBAreaBytes.GetLength(0) - 1
                            iChk += CDBAreaBytes(iIndex)
                            iChk = iChk Mod MAX_DIM_CHK
                        Next
                    End If
                Next
            ElseIf eCDBFormat = eCDBApplicationFormat.Intermediate Then
                MsgBox("ApplicationCompiler_CalculateChecksum: Intermediata format TO DO")
            Else
                MsgBox("ApplicationCompiler_CalculateChecksum: CDBFormat unknown")
            End If

            Return Convert.ToUInt16(iChk)
        End Function

        ''' <summary>
        ''' Adds the area's table bytes and then each nested area's sum, all modulo 65536.
        ''' headerTable is matched by reference and its first two bytes, the checksum slot, are
        ''' skipped, so the result does not depend on an earlier stored checksum. Nested areas are
        ''' summed with the same reference, which matches none of their tables, so their bytes count
        ''' in full.
        ''' </summary>
        Public Shared Function CalculateChecksum(ByVal cdbArea As CDBArea, ByVal headerTable As CDBTable) As UInt16
            Dim iIndex, iChk As Integer
            Dim tbl As CDBTable
            Dim subArea As CDBArea
            Dim areaBytes(), bytItem() As Byte

            For Each tbl In cdbArea.Tables
                If tbl Is headerTable Then
                    ' The checksum bytes of the header are not part of the checksum
                    bytItem = tbl.Area
                    ReDim areaBytes(bytItem.GetLength(0) - 1 - DIM_CHECKSUM)
                    Array.Copy(bytItem, DIM_CHECKSUM, areaBytes, 0, bytItem.GetLength(0) - DIM_CHECKSUM)
                Else
                    areaBytes = tbl.Area
                End If

                For iIndex = 0 To areaBytes.GetLength(0) - 1
                    iChk = (iChk + areaBytes(iIndex)) Mod MAX_DIM_CHK
                Next
            Next

            If cdbArea.CDBAreas.Count > 0 Then
                For Each subArea In cdbArea.CDBAreas
                    iChk = (iChk + Convert.ToInt32(CalculateChecksum(subArea, headerTable))) Mod MAX_DIM_CHK
                Next
            End If

            Return Convert.ToUInt16(iChk)
        End Function

        ''' <summary>
        ''' Combines bytes with XOR into an Integer, so the result stays in 0..255; bytes 0x0F and
        ''' 0xF0 give 0xFF. For a HeaderArea only the four external table types are gathered,
        ''' appended in order into one buffer. Any other area adds all of its bytes.
        ''' </summary>
        Public Shared Function CalculateXOR(ByVal cdbAreas As CDBAreas) As Integer
            Dim area As CDBArea
            Dim iIndex, iOffset, LAXlength As Integer
            Dim xapTbls As CDBApplicationTable
            Dim CDBAreaBytes(), bytItem() As Byte
            Dim Chk As Integer

            ' Scorre le CDBAreas
            CDBAreaBytes = Nothing
            For Each area In cdbAreas
                If TypeOf area Is HeaderArea Then
                    ' Nel caso della Header Area posso fare la XOR delle sole tabelle che eseguono il check
                    For Each xapTbls In area.Tables
                        If xapTbls.Type = eCDBApplicationTable.ExtLibraryTable Or xapTbls.Type = eCDBApplicationTable.ExtComTable Or xapTbls.Type = eCDBApplicationTable.ExtApplicationTable _
                            Or xapTbls.Type = eCDBApplicationTable.ExtProgTable Then
                            bytItem = xapTbls.Area
                            LAXlength += bytItem.GetLength(0)
                            ReDim Preserve CDBAreaBytes(LAXlength - 1)
                            Array.Copy(bytItem, 0, CDBAreaBytes, iOffset, bytItem.GetLength(0))
                            iOffset = iOffset + bytItem.GetLength(0)
                        End If
                    Next
                Else
                    CDBAreaBytes = area.Area
                End If

                For iIndex = 0 To CDBAreaBytes.GetLength(0) - 1
                    Chk = Chk Xor CDBAreaBytes(iIndex)
                Next
            Next

            Return Chk
        End Function

        ''' <summary>
        ''' Adds, modulo 65536, the character codes at positions 1, 3, 4, 8 and 9 of each visible NV
        ''' and CP name. The type ID is reduced modulo 65536 before it is added, but the running sum
        ''' is not reduced at that step. The visible counts are added at the end. On Error Resume
        ''' Next skips any failing statement, such as Asc on an empty Mid result for a short name.
        ''' For example, "nviTemp01" adds the codes of n, i, T, 0 and 1.
        ''' </summary>
        Public Shared Function CalculateProfileCheck(ByVal _app As JALBERIO.FX.Applications.Application) As Integer
            On Error Resume Next

            Dim npr As NetworkProfile
            Dim ncp As NetworkCP
            Dim nnv As NetworkNV
            Dim CPCnt, NVCnt As Integer
            Dim chkSum As Integer

            npr = _app.NetworkProfile
            If Not (npr Is Nothing) Then

                If Not (npr.NVs Is Nothing) Then

                    For Each nnv In npr.NVs
                        If nnv.IsVisible Then
                            NVCnt += 1
                            chkSum = (chkSum + Asc(Mid(nnv.Name, 1))) Mod MAX_DIM_CHK
                            chkSum = (chkSum + Asc(Mid(nnv.Name, 3))) Mod MAX_DIM_CHK
                            chkSum = (chkSum + Asc(Mid(nnv.Name, 4))) Mod MAX_DIM_CHK
                            chkSum = (chkSum + Asc(Mid(nnv.Name, 8))) Mod MAX_DIM_CHK
                            chkSum = (chkSum + Asc(Mid(nnv.Name, 9))) Mod MAX_DIM_CHK
                            chkSum += Convert.ToInt32(nnv.Type.ID) Mod MAX_DIM_CHK
                        End If
                    Next

                    chkSum += NVCnt

                End If

                If Not (npr.CPs Is Nothing) Then

                    For Each ncp In npr.CPs
                        If ncp.IsVisible Then
                            CPCnt += 1
                            chkSum = (chkSum + Asc(Mid(ncp.Name, 1))) Mod MAX_DIM_CHK
                            chkSum = (chkSum + Asc(Mid(ncp.Name, 3))) Mod MAX_DIM_CHK
                            chkSum = (chkSum + Asc(Mid(ncp.Name, 4))) Mod MAX_DIM_CHK
                            chkSum = (chkSum + Asc(Mid(ncp.Name, 8))) Mod MAX_DIM_CHK
                            chkSum = (chkSum + Asc(Mid(ncp.Name, 9))) Mod MAX_DIM_CHK
                            chkSum += Convert.ToInt32(ncp.Type.ID) Mod MAX_DIM_CHK
                        End If
                    Next

                    chkSum += CPCnt

                End If

            End If

            Return chkSum
        End Function

        ''' <summary>
        ''' Hex text lengths become byte counts at two characters per byte, and Nothing counts as
        ''' zero; lengths of 40, 12 and 8 characters give 30.
        ''' </summary>
        Private Shared Function _getTabsSize(sObjTab As String, sNVsTab As String, sCPsTab As String) As Short
            Dim shTabSize As Short

            If Not sObjTab Is Nothing Then
                shTabSize = sObjTab.Length \ 2
            End If

            If Not sNVsTab Is Nothing Then
                shTabSize += sNVsTab.Length \ 2
            End If

            If Not sCPsTab Is Nothing Then
                shTabSize += sCPsTab.Length \ 2
            End If

            Return shTabSize
        End Function

        ''' <summary>
        ''' Adds the three table lengths in bytes, treating a missing table as zero; the result is a
        ''' Short, so the total must stay at or below 32767.
        ''' </summary>
        Private Shared Function _TablesSize(ByVal ObjTable As CDBApplicationTable, ByVal NVsTable As CDBApplicationTable, ByVal CPsTable As CDBApplicationTable) As Short
            Dim shTabSize As Short

            If Not ObjTable Is Nothing Then
                shTabSize = ObjTable.Area.Length
            End If

            If Not NVsTable Is Nothing Then
                shTabSize += NVsTable.Area.Length
            End If

            If Not CPsTable Is Nothing Then
                shTabSize += CPsTable.Area.Length
            End If

            Return shTabSize
        End Function

        ''' <summary>
        ''' Only the CP-values case computes a size, the sum of the type lengths of all CPs whether
        ''' connected or not. The CPs table and any other kind return 0, as does a Nothing profile.
        ''' </summary>
        Private Shared Function _getTableSize(ByVal devProfile As DeviceProfile, ByVal tableType As eCDBApplicationTable) As Short
            Dim cp As DeviceCP
            Dim shTableSize As Short

            If (devProfile Is Nothing) Then
                Return 0
            End If

            Select Case tableType
                Case eCDBApplicationTable.CPsTable

                Case eCDBApplicationTable.CPsValuesTable
                    If (Not devProfile.CPs Is Nothing) Then
                        For Each cp In devProfile.CPs
                            shTableSize += cp.Type.Length
                        Next
                    End If
            End Select

            Return shTableSize
        End Function

        ''' <summary>
        ''' Adds the CDB firmware dimension of each native object in the list as a Short.
        ''' </summary>
        Private Shared Function _getObjsTableSize(appObjs As AppObjects) As Short
            Dim shTableSize As Short

            If (Not appObjs Is Nothing) Then
                For Each obj As AppObject In appObjs
                    If TypeOf obj Is NativeObject Then
                        shTableSize += CShort(obj.FWDimension.CDB)
                    Else
                        _getObjsTableSize(CType(obj, MacroObject).AppObjects)
                    End If
                Next
            End If

            Return shTableSize
        End Function

        ''' <summary>
        ''' Input NVs and all CPs push a reference (the NV or CP supply kind, the item's
        ''' ExportIndex, no sub-index, the type factor) to every native input they reach. Struct
        ''' fields are pushed separately with their offset as sub-index. Connections between object
        ''' outputs and inputs are handled last, by _fillUpInputsWithOutputs.
        ''' </summary>
        Private Shared Sub _fillUpObjInputs(objs As AppObjects, profile As DeviceProfile)
            ' Occorre inserire i numeri di ExecOrder e Index del DevObj tra gli input degli
            ' app obj connessi
            Dim ndeCP As DeviceCP
            Dim ndeNV As DeviceNV

            ' Scorro le DevNVs e trasferisco gli Indici collegati ai vari Ingressi
            If Not profile Is Nothing AndAlso Not profile.NVs Is Nothing Then
                For Each ndeNV In profile.NVs
                    If ndeNV.Direction = eDirection.Input Then
                        If ndeNV.IsConnected And Not ndeNV.Type Is Nothing Then
                            ' The condition matches the one in CompileNVs, so the ExportIndex
                            ' passed is one CompileNVs assigned and never -1.
                            _supplyInputs(ndeNV, ExportManager.eRefType.NVISupply, ndeNV.ExportIndex, -1, ndeNV.Type.TypeInfo.Factor)
                        End If

                        'supply each field of a struct
                        _supplyWithFields(ndeNV, ExportManager.eRefType.NVISupply)
                    End If
                Next
            End If

            ' Set input of modul connected to CPs
            If Not profile Is Nothing AndAlso Not profile.CPs Is Nothing Then
                For Each ndeCP In profile.CPs
                    ' The IsConnected test matches CompileCPs, so this CP has a real export index.
                    If ndeCP.IsConnected Then
                        _supplyInputs(ndeCP, ExportManager.eRefType.CPSupply, ndeCP.ExportIndex, -1, ndeCP.Type.TypeInfo.Factor)
                    End If

                    'supply each field of a struct
                    _supplyWithFields(ndeCP, ExportManager.eRefType.CPSupply)
                Next
            End If

            _fillUpInputsWithOutputs(objs)
        End Sub

        ''' <summary>
        ''' For each connected output, the output returned by Connector.GetOutputSource supplies the
        ''' ExecOrder of its container, its index and its factor. That reference is written into the
        ''' native inputs reached from this output. Macros are entered recursively, so outputs
        ''' inside them are handled as well.
        ''' </summary>
        Private Shared Sub _fillUpInputsWithOutputs(objs As AppObjects)
            ' Qui occorre fare in "connessione virtuale" degli input ancora liberi 
            ' trasferendo ExecOrder e IndexOutput dell'oggetto connesso all'Input
            Dim mBlck As MacroObject
            Dim objOut As Output
            Dim outp As Output

            If Not objs Is Nothing Then
                For Each obj As JALBERIO.FX.Objects.AppObject In objs
                    If Not obj.Outputs Is Nothing Then
                        For Each outp In obj.Outputs
                            If outp.Connected Then
                                objOut = JALBERIO.FX.Objects.Connector.GetOutputSource(outp)
                                _supplyInputs(outp, ExportManager.eRefType.OutputSupply, _
                                    objOut.ContainerObject.ExecOrder, objOut.Index, objOut.Type.TypeInfo.Factor)
                            End If
                        Next
                    End If

                    If TypeOf obj Is MacroObject Then
                        mBlck = CType(obj, MacroObject)
                        _fillUpInputsWithOutputs(mBlck.AppObjects)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' An Input on a native object gets the reference bytes at the start of its FWInfo.Raw. An
        ''' Input on any other object is itself treated as a source and its targets are followed
        ''' recursively. Targets that are not Inputs are ignored.
        ''' </summary>
        Private Shared Sub _supplyInputs(src As ISource, refType As ExportManager.eRefType, srcIndex As Short, srcSubIndex As Short, factor As Byte)
            ' Ricerca ricorsiva degli Ingressi appartenenti a Modul
            Dim inp As Input
            Dim modElemInfo() As Byte

            For Each trg As ITarget In src.Targets
                If TypeOf trg Is Input Then
                    inp = CType(trg, Input)

                    If TypeOf inp.ContainerObject Is JALBERIO.Common.Objects.INativeObject Then
                        ' Se il connettore è di tipo extended allora lo passo al factor
                        modElemInfo = ExportManager.BuildItemReference(refType, srcIndex, srcSubIndex)
                        modElemInfo.CopyTo(inp.FWInfo.Raw, 0)
                        If inp.IsExtended Then
                            ' The factor overwrites byte 2 after the reference copy, so an
                            ' extended input carries it in place of whatever the reference wrote
                            ' there.
                            inp.FWInfo.Raw(2) = factor
                        End If
                    Else
                        _supplyInputs(inp, refType, srcIndex, srcSubIndex, factor)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Only struct-typed items are handled. Each connected, typed field pushes a reference with
        ''' the parent's ExportIndex and the field's Offset as sub-index, so a CP at index 3 with a
        ''' field at offset 4 gives index 3 and sub-index 4.
        ''' </summary>
        Private Shared Sub _supplyWithFields(devItem As DeviceItem, refType As ExportManager.eRefType)
            'supply each field of a struct
            If TypeOf (devItem.Type) Is StructType Then

                For Each item As BaseItem In CType(devItem, StructItem).Fields
                    If item.Connected And Not item.Type Is Nothing Then
                        _supplyInputs(CType(item, ISource), refType, devItem.ExportIndex, CType(item, StructItem).Offset, item.Type.TypeInfo.Factor)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' The table is a 4-byte header followed by each top-level object's compiled bytes in list
        ''' order. The header holds the total table length in bytes 0-1, the native object count at
        ''' byte 2 and a zero at byte 3. Two objects of 10 and 6 bytes give a length of 20. When
        ''' appObjs is Nothing, the 4 header bytes are returned as zeros.
        ''' </summary>
        Private Shared Function _compileObjects(appObjs As AppObjects) As Byte()
            Dim objCmpl As ObjectCompiler = Nothing
            Dim objsItem() As Byte = Nothing
            Dim objsTab() As Byte = Nothing
            Dim dimBuff As Integer
            Dim swId As String
            Dim s() As Byte

            ' Init the objects table header
            ReDim objsTab(3)

            If Not appObjs Is Nothing Then
                For Each appObj As AppObject In appObjs
                    swId = appObj.SwID
                    Select Case swId
                        Case SW_ID_OBJ_XT_XP
                            objCmpl = New XTXPObjectCompiler
                        Case SW_ID_OBJ_PLC
                            objCmpl = New PLCObjectCompiler
                        Case SW_ID_OBJ_MACRO
                            objCmpl = New MacroObjectCompiler
                        Case SW_ID_OBJ_GATEWAY
                            objCmpl = New GatewayObjectCompiler
                        Case SW_ID_OBJ_NRMSens
                            objCmpl = New RoomSensorCompiler
                        Case Else
                            ' Here we can have AO10 or other general objects
                            objCmpl = New NativeObjectCompiler
                    End Select

                    objsItem = objCmpl.CompileObject(appObj)
                    ' Alloc new buffer + new Obj
                    dimBuff = objsTab.Length
                    ' ReDim without Preserve allocates a new zeroed array, so s keeps the old
                    ' bytes; they are copied back and the new object's bytes are appended at the
                    ' old length.
                    s = objsTab
                    ReDim objsTab(dimBuff + objsItem.Length - 1)
                    s.CopyTo(objsTab, 0)
                    objsItem.CopyTo(objsTab, dimBuff)
                Next

                ' Fix setting obj num of Items in the first objTab byte item
                Dim sBytes() As Byte
                sBytes = BitConverter.GetBytes(CShort(objsTab.Length))
                sBytes = ExportManager.SwapBytes(sBytes)
                sBytes.CopyTo(objsTab, 0)
                ' The counter must be zeroed because _calculateObjsNum adds to the shared iNumObj;
                ' CByte throws if more than 255 objects are counted.
                iNumObj = 0
                objsTab(2) = CByte(_calculateObjsNum(appObjs))

                objsTab(3) = 0

            End If

            Return objsTab
        End Function

        ''' <summary>
        ''' Counts non-macro objects at any depth by recursing into macros, adding to the shared
        ''' iNumObj, which already holds the total when the inner calls return. Two native objects
        ''' plus a macro holding three give 5.
        ''' </summary>
        Private Shared Function _calculateObjsNum(appObjs As AppObjects) As Integer
            Dim newObj As AppObject

            If Not appObjs Is Nothing Then
                For Each newObj In appObjs

                    If (TypeOf newObj Is MacroObject) Then
                        _calculateObjsNum(CType(newObj, MacroObject).AppObjects)
                    Else
                        ' ElementiContenutiNelMacro non vanno a costituire numeri degli oggetti
                        iNumObj += 1
                    End If

                Next
            End If
            Return iNumObj
        End Function

        ''' <summary>
        ''' Builds a 6-byte entry: offset at bytes 0-1, link at 2-3, factor at 4, and attribute
        ''' flags at 5 ORed with the type length shifted left by 2 (length 4 ORs in 16). Input NVs
        ''' get a zero link, GRLD and the type's factor. Output NVs link to the producing object's
        ''' ExecOrder and output index, use GROV, and take their factor from the shared type
        ''' builder. Lengths up to 63 fit; higher bits are lost in the Byte shift.
        ''' </summary>
        Private Shared Function _CompileNV(devNV As DeviceNV, offset As Short) As Byte()
            Dim bytItem() As Byte = New Byte(5) {}
            Dim bytLnks() As Byte = New Byte(1) {}
            Dim bytOffset() As Byte = New Byte(1) {}
            Dim bytAttr, bytLenght, bytFactor As Byte
            Dim srcBlck As AppObject
            Dim srcLnk As Output

            bytOffset = ExportManager.SwapBytes(BitConverter.GetBytes(offset))

            ' Compile LinkInfo()
            If devNV.Direction = eDirection.Input Then
                bytLnks(0) = 0
                bytLnks(1) = 0
                bytAttr = eAttribs.GRLD
                bytFactor = devNV.Type.TypeInfo.Factor
            Else
                srcLnk = JALBERIO.FX.Objects.Connector.GetOutputSource(devNV)
                srcBlck = CType(srcLnk.ContainerObject, AppObject)
                bytLnks = ExportManager.BuildItemReference(ExportManager.eRefType.OutputSupply, _
                    srcBlck.ExecOrder, srcLnk.Index)
                bytAttr = eAttribs.GROV

                ' _oTypeBuilder must already be set by CompileDeviceApplication; the factor
                ' depends on both the NV's numeric type ID and the source output's type ID.
                bytFactor = _oTypeBuilder.GetFactor(devNV.Type.NumericID.ToString, srcLnk.TypeID)
            End If

            ' Compile Attributes
            bytLenght = CByte(devNV.Type.Length) << 2
            bytAttr = bytAttr Or bytLenght

            ' Fill the Buffer
            bytOffset.CopyTo(bytItem, 0)
            bytLnks.CopyTo(bytItem, 2)

            bytItem(4) = bytFactor
            bytItem(5) = bytAttr

            Return bytItem
        End Function

        ''' <summary>
        ''' Builds a 4-byte entry: type length at byte 0 (CType throws above 255), factor at byte 1,
        ''' and the offset into the CP values at bytes 2-3.
        ''' </summary>
        Private Shared Function _comppileCP(devCP As DeviceCP, offset As Short) As Byte()
            Dim bytItem() As Byte = New Byte(3) {}
            Dim bytOffset() As Byte = New Byte(1) {}

            ' Compile LinkInfo()
            bytItem(1) = devCP.Type.TypeInfo.Factor
            bytOffset = ExportManager.SwapBytes(BitConverter.GetBytes(offset))
            bytOffset.CopyTo(bytItem, 2)
            bytItem(0) = CType(devCP.Type.Length, Byte)

            Return bytItem
        End Function

        ''' <summary>
        ''' Returns a field's raw value. For a nested struct it returns its fields' values joined in
        ''' order, recursing to any depth, in a buffer sized to the struct's type length, so the
        ''' field lengths must not add up to more than that.
        ''' </summary>
        Private Shared Function _getCPFieldValue(field As BaseItem) As Byte()
            Dim cp() As Byte
            Dim fieldNo As Integer
            Dim item As BaseItem

            ' Gestione di grafi (o sottografi) costruiti con oggetti di tipo CP
            If (TypeOf field.Type Is StructType) Then
                ReDim cp(field.Type.Length - 1)
                fieldNo = 0

                ' Leggo il contenuto del sottografo ricorsivamente 
                ' (l'unico modo e' entrare nel campo per scovare la/le CP 
                ' collegate)
                For Each item In CType(field, StructItem).Fields
                    Dim chpBuff As Byte()

                    chpBuff = _getCPFieldValue(item)
                    chpBuff.CopyTo(cp, fieldNo)
                    fieldNo += item.Type.Length
                Next
                Return cp
            Else
                Return Converter.ValueToRaw(field, True)
            End If
        End Function

        ''' <summary>
        ''' The descriptors area and the global areas are attached as nested areas under a 6-byte
        ''' header, with the checksum at 0-1 and the length at 2-5. The stored length is the nested
        ''' areas' bytes plus 4; areas of 48, 200 and 120 bytes give 372. The checksum covers the
        ''' nested areas in full and this header after its first two bytes.
        ''' </summary>
        Private Shared Function _compileExtendedApplicationArea(globalDescsArea As GlobalDescriptorsArea, globalAreas() As CDBArea) As ExtendedArea
            Dim bytChecksum() As Byte = New Byte(DIM_CHECKSUM - 1) {}
            Dim bytDim() As Byte = New Byte(DIM_CDB_APP_ID - 1) {}
            Dim bytOffsetNLen() As Byte = New Byte(5) {}
            Dim extAppArea As ExtendedArea
            Dim extHeader As ExtendedHeaderTable
            Dim shCurrAreaLen, i As Integer

            extAppArea = New ExtendedArea(EXTENDED_AREA_ID, "ExtendedArea")
            extHeader = New ExtendedHeaderTable(bytOffsetNLen, 0, "ExtendedHeader", eCDBApplicationTable.ExtendedHeader)
            extAppArea.AddTable(extHeader)

            ' Init the len with the cks and the len in the header (4 byte)
            shCurrAreaLen = DIM_CHECKSUM + DIM_CDB_SIZE

            extAppArea.CDBAreas.Add(globalDescsArea)
            shCurrAreaLen += globalDescsArea.Area.Length

            For i = 0 To globalAreas.Length - 1
                shCurrAreaLen += globalAreas(i).Area.Length
                extAppArea.CDBAreas.Add(globalAreas(i))
            Next

            ' Length definition
            bytDim = BitConverter.GetBytes(shCurrAreaLen)
            ExportManager.SwapBytes(bytDim).CopyTo(bytOffsetNLen, DIM_CHECKSUM)

            ' Checksum definition
            bytChecksum = BitConverter.GetBytes(CalculateChecksum(extAppArea, extHeader))
            ExportManager.SwapBytes(bytChecksum).CopyTo(bytOffsetNLen, 0)

            _compileExtendedApplicationArea = extAppArea
        End Function

        ''' <summary>
        ''' Uses the same header scheme as CompileGlobalArea: an 8-byte header (checksum, length
        ''' minus 2 from byte 2, count at 6, zero at 7) followed by one descriptor per global area,
        ''' with the length and checksum written after the descriptors are added. Two global areas
        ''' give 8 + 20 = 28 bytes, stored as 26.
        ''' </summary>
        Private Shared Function _compileGlobalDescriptorsArea(globalAreas() As CDBArea) As GlobalDescriptorsArea
            Dim bytChecksum() As Byte = New Byte(DIM_CHECKSUM - 1) {}
            Dim bytLen() As Byte = New Byte(DIM_CDB_APP_ID - 1) {}
            Dim bytAppArea() As Byte
            Dim shAreaLen, iLoop As Integer
            Dim descriptorsTbls(globalAreas.Length - 1) As CDBTable
            Dim globalDescsArea As GlobalDescriptorsArea
            Dim globalHeader As DescriptorHeaderTable

            globalDescsArea = New GlobalDescriptorsArea(GLOBAL_DESCRIPTORS_AREA_ID, "GlobalDescriptorsArea")

            ' Init globalHeader to calculate the checkSum
            shAreaLen = 8
            ReDim bytAppArea(shAreaLen - 1)
            globalHeader = New DescriptorHeaderTable(bytAppArea, -1, "GlobalHeader", eCDBApplicationTable.DescriptorHeader)
            globalDescsArea.AddTable(globalHeader)

            descriptorsTbls = CompileGlobalDescriptorsTable(globalAreas)
            For iLoop = 0 To descriptorsTbls.Length - 1
                globalDescsArea.AddTable(descriptorsTbls(iLoop))
                shAreaLen = shAreaLen + descriptorsTbls(iLoop).Area.Length
            Next

            ' Adding Descriptor ID and NumOfDescriptor
            bytAppArea(7) = 0
            bytAppArea(6) = CByte(globalAreas.Length)

            ' Length definition
            bytLen = BitConverter.GetBytes(shAreaLen - DIM_CDB_SIZE)
            ExportManager.SwapBytes(bytLen).CopyTo(bytAppArea, DIM_CDB_SIZE)

            ' Checksum definition
            bytChecksum = BitConverter.GetBytes(CalculateChecksum(globalDescsArea, globalHeader))
            ExportManager.SwapBytes(bytChecksum).CopyTo(bytAppArea, 0)

            Return globalDescsArea
        End Function

        ''' <summary>
        ''' Non-macro objects get consecutive numbers, depth-first in list order, starting from the
        ''' ByRef value, which is left one past the last number used; macros get -1. Objects A,
        ''' Macro(B, C), D starting from 0 give A=0, macro -1, B=1, C=2, D=3, and leave 4.
        ''' </summary>
        Public Shared Sub SetObjectsExecOrder(ByVal objs As AppObjects, ByRef shStartExecOrder As Short)
            If Not objs Is Nothing Then
                For Each obj As AppObject In objs
                    If TypeOf obj Is MacroObject Then
                        ' recursion to manage the objs in a MacroObject
                        Dim objMacro As MacroObject = CType(obj, MacroObject)
                        obj.ExecOrder = -1
                        SetObjectsExecOrder(objMacro.AppObjects, shStartExecOrder)
                    Else
                        obj.ExecOrder = shStartExecOrder
                        shStartExecOrder += 1
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Serialize the Sections of the table Control App Area
        ''' </summary>
        ''' <param name="cdbArea">The CDB area</param>
        ''' <returns>The serialized byte stream</returns>
        Public Shared Function SerializeControlAppArea(cdbArea As ControlApplicationArea) As String
            Dim sTblHead, sTblPoint, sTblMain, sTblNvs, sTblCps, sTblCpVals As String

            sTblHead = Nothing
            sTblPoint = Nothing
            sTblMain = Nothing
            sTblNvs = Nothing
            sTblCps = Nothing
            sTblCpVals = Nothing
            ' Tables are chosen by description, so the output order is always header, pointers,
            ' objects, NVs, CPs, CP values, whatever order they were added in. A missing table
            ' formats as empty text, and with a repeated description only the last table is kept.
            For Each tbl As CDBTable In cdbArea.Tables
                Select Case tbl.Description
                    Case HEADER_TABLE
                        sTblHead = ExportManager.ByteToHex(tbl.Area)
                    Case POINTERS_TABLE
                        sTblPoint = ExportManager.ByteToHex(tbl.Area)
                    Case OBJECT_TABLE
                        sTblMain = ExportManager.ByteToHex(tbl.Area)
                    Case NV_TABLE
                        sTblNvs = ExportManager.ByteToHex(tbl.Area)
                    Case CPs_TABLE
                        sTblCps = ExportManager.ByteToHex(tbl.Area)
                    Case CP_VALUE_TABLE
                        sTblCpVals = ExportManager.ByteToHex(tbl.Area)
                End Select
            Next

            Return String.Format("{0}{1}{2}{3}{4}{5}", sTblHead, sTblPoint, sTblMain, sTblNvs, sTblCps, sTblCpVals)
        End Function

        ''' <summary>
        ''' Returns the hex text of one table's bytes, using the same encoding as
        ''' SerializeControlAppArea.
        ''' </summary>
        Public Shared Function SerializeTable(cdbTable As CDBApplicationTable) As String
            Return ExportManager.ByteToHex(cdbTable.Area)
        End Function

    End Class

End Namespace
