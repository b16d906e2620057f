' Compiles an Iom application object into one byte stream. The stream holds a 7-byte header, a
' 14-byte general configuration, a 5-byte device-info block and an optional 4-byte application ID,
' followed by one block for each connected input, output and attribute. CompileObject drives the
' work: it calls CalculateCDBSize, which runs BuildItem to fill the shared counters and item lists
' that every later step reads, and it calls CalculateDDBSize to get a second size stored in the
' header. pCompilerItem encodes each queued item, CompileDeviceInfo builds the address/enable
' block, and ExportObject returns the whole stream as hex. When the DEBUG environment variable is
' non-empty, trace text and a hex dump are also written to files.
Imports JALBERIO.FX.Objects
Imports System.IO
Imports System.Xml
Imports JALBERIO.FX.Common
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Objects.Iom

Namespace JALBERIO.FX.Compilers
    ''' <summary>
    ''' The counters, item lists and address/enable inputs are instance fields that BuildItem
    ''' rebuilds on every CalculateCDBSize call, so two compiles interleaved on one instance would
    ''' read each other's items.
    ''' </summary>
    Public Class IomCompiler
        Inherits ObjectCompiler


#Region "Constants"

        ''' <summary>
        ''' The general configuration is 14 bytes: flags, protocol, two zero bytes, priority, three
        ''' counts, then three 2-byte stream offsets at indexes 8, 10 and 12.
        ''' </summary>
        Protected Const DIM_SNSR_GNRL_CONF_SIZE As Integer = 14
        Protected Const DIM_DEV_SIZE As Integer = 5
        Protected Const DEVICES_INFO As Integer = 6
        ''' <summary>
        ''' Starting value of the sum built in CalculateDDBSize.
        ''' </summary>
        Protected Const DDB_HEAD_FIX As Integer = 6
        ''' <summary>
        ''' Per-item block sizes; they match the 8-byte and 5-byte arrays that pCompilerItem
        ''' allocates for inputs and outputs.
        ''' </summary>
        Protected Const DIM_SNSR_INP_SIZE As Integer = 8
        Protected Const DIM_SNSR_OUT_SIZE As Integer = 5
        Protected Const DIM_SNSR_ATT_HEADER_SIZE As Integer = 4
        ''' <summary>
        ''' N2_OPEN_PROTOCOL is written into the protocol byte, while FX_DEVICE_PROTOCOL is added
        ''' into the flags byte.
        ''' </summary>
        Protected Const N2_OPEN_PROTOCOL As Byte = 1
        Protected Const FX_DEVICE_PROTOCOL As Byte = 2
        Protected Const N2_ATTRIBUTE_VALUE As Byte = 2
        ''' <summary>
        ''' 21 = 7 header bytes + 14 general configuration bytes; the device-info block starts at
        ''' this index.
        ''' </summary>
        Protected Const DIM_HEADER_SIZE As Integer = 21
#End Region

        ''' <summary>
        ''' Copied into m_nConnectedDevice by BuildItem.
        ''' </summary>
        Private Const K_NUM_DEVICES As Integer = 1

        ''' <summary>
        ''' These flags are bits separate from FX_DEVICE_PROTOCOL (2), so adding them acts like OR:
        ''' the last object with the ID check gives 2 + 8 + 16 = 26.
        ''' </summary>
        Private Const K_RESET_FLAG As Byte = 8
        Private Const K_APPIDCHECK_FLAG As Byte = 16
        ''' <summary>
        ''' An unconnected input is taken as the address or enable input only when both its name and
        ''' its trimmed CompatibleList text match these pairs.
        ''' </summary>
        Private Const K_ADDRESS_INPUT_NAME As String = "Address"
        Private Const K_ENABLE_INPUT_NAME As String = "Disable"
        Private Const K_ADDRESS_INPUT_COMPATIBLE_LIST As String = "10175"
        Private Const K_ENABLE_INPUT_COMPATIBLE_LIST As String = "10149"

        ''' <summary>
        ''' Set by BuildItem and read by CompileDeviceInfo; Nothing makes the matching device-info
        ''' bytes zero.
        ''' </summary>
        Private m_oInputAddress As Input
        Private m_oInputEnable As Input


        ''' <summary>
        ''' Index 0 holds the device address added by BuildItem; CompileDeviceInfo reads it from
        ''' there.
        ''' </summary>
        Protected m_arrFixObjItem As New ArrayList()  'array list with all fix object item
        ''' <summary>
        ''' Connected inputs, then outputs, then attributes, in that order; CompileObject writes
        ''' their blocks in this sequence.
        ''' </summary>
        Protected m_arrVarObjItem As New ArrayList() 'array list with all variable item


        ''' <summary>
        ''' Set to 5 by BuildItem, the same size as the device-info block.
        ''' </summary>
        Protected m_nFixCDBLen As Integer
        Protected m_nNumInps As Integer
        Protected m_nNumOuts As Integer
        Protected m_nNumAtts As Integer
        Protected m_nConnectedDevice As Byte
        Protected m_oXmlDocN2Open As XmlDocument
        Protected m_oXmlDocGatewayInfo As XmlDocument
        ''' <summary>
        ''' Controls the 4-byte application ID and the +16 flag. CalculateCDBSize and CompileObject
        ''' both read it, so it must not change between those two calls or the stream size and the
        ''' write positions would disagree.
        ''' </summary>
        Protected K_ENABLE_APPLICATION_ID_CHECK As Boolean = True
        ''' <summary>
        ''' Builds the stream in CDB order. It computes the sizes first (which also runs BuildItem),
        ''' then fills the header and general configuration, then writes the application ID and item
        ''' blocks at the running index i, and finally copies the fixed parts into indexes 0–25.
        ''' </summary>
        Public Overrides Function CompileObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As Byte()
            Dim msDebugOutput As FileStream = Nothing
            Dim swDebugOutput As StreamWriter = Nothing
            ' Any non-empty DEBUG value turns on both the trace file and the hex dump below.
            Dim bDebugOn As Boolean = Not (String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DEBUG")))
            Dim ddbSize As Integer
            Dim byTempDevInfo, byTempCompiledStream, byTempCpltSnsrStrm As Byte()
            Dim baTempDDBSize(), baTempCDBSize() As Byte
            Dim i As Integer

            Dim ddb_size As Integer


            If bDebugOn Then
                Try
                    ' One trace file per device key and Iom object number; FileMode.Create
                    ' overwrites an earlier trace.
                    msDebugOutput = New FileStream("c:\\" & _
                    "IOMCompiledStream_" & CType(appObj, JALBERIO.FX.Objects.Iom.IomObject).DeviceKey & "_iomObjNum_" & CType(appObj, JALBERIO.FX.Objects.Iom.IomObject).IomObjNumber.ToString & ".txt", FileMode.Create, FileAccess.Write)
                    swDebugOutput = New StreamWriter(msDebugOutput)
                Catch ex As Exception
                    ' A failure to open the trace only turns tracing off; the compile still goes
                    ' on.
                    bDebugOn = False
                    If swDebugOutput IsNot Nothing Then
                        swDebugOutput.Close()
                        swDebugOutput.Dispose()
                    End If
                    If msDebugOutput IsNot Nothing Then
                        msDebugOutput.Close()
                        msDebugOutput.Dispose()
                    End If
                End Try
            End If


            Try
                'CDB calculation
                Dim activeAppObj As AppObject

                activeAppObj = CType(appObj, AppObject)
                ' This call must come first, because it runs BuildItem, and the counts,
                ' m_arrVarObjItem and the device-info inputs used below all come from it.
                activeAppObj.FWDimension.CDB = CalculateCDBSize(appObj)

                'Copy fix part in CDB
                Dim arSnsrCDB(6), arObjId() As Byte
                ' arSnsrCDB has indexes 0–6: byte 0 is zero, bytes 1–2 are the object ID, bytes
                ' 3–4 the CDB length and bytes 5–6 the DDB length, each passed through
                ' ExportManager.SwapBytes.
                i = 0
                arSnsrCDB(i) = 0 'STOC
                i += 1
                arObjId = ExportManager.SwapBytes(BitConverter.GetBytes(CType(appObj, NativeObject).FwID))
                arObjId.CopyTo(arSnsrCDB, i)
                i += 2
                If bDebugOn Then
                    swDebugOutput.WriteLine("Object ID: " + ExportManager.ByteToHex(arObjId))
                End If

                ' CShort raises OverflowException when the CDB size is above 32767.
                baTempCDBSize = ExportManager.SwapBytes(BitConverter.GetBytes(CShort(activeAppObj.FWDimension.CDB)))
                baTempCDBSize.CopyTo(arSnsrCDB, i)
                i += 2
                If bDebugOn Then
                    swDebugOutput.WriteLine("CDB length: " + ExportManager.ByteToHex(baTempCDBSize))
                End If

                ' The DDB size is stored on the object and also written into header bytes 5–6.
                ddbSize = CalculateDDBSize(appObj)
                activeAppObj.FWDimension.DDB = ddbSize

                baTempDDBSize = ExportManager.SwapBytes(BitConverter.GetBytes(CShort(ddbSize)))
                baTempDDBSize.CopyTo(arSnsrCDB, i)
                If bDebugOn Then
                    swDebugOutput.WriteLine("DDB length: " + ExportManager.ByteToHex(baTempDDBSize))
                End If
                ' i is now 7, the end of the header.
                i += 2


                'Sensor general configuration
                Dim arSnsrGnrlConf(DIM_SNSR_GNRL_CONF_SIZE - 1) As Byte
                Dim byFlagsReset As Byte = 0

                ' Only the object flagged IsLast carries the reset flag.
                If (CType(appObj, JALBERIO.FX.Objects.Iom.IomObject).IsLast) Then
                    byFlagsReset = K_RESET_FLAG
                End If

                If K_ENABLE_APPLICATION_ID_CHECK Then
                    arSnsrGnrlConf(0) = CByte(FX_DEVICE_PROTOCOL + byFlagsReset + K_APPIDCHECK_FLAG) 'Flags
                Else
                    arSnsrGnrlConf(0) = CByte(FX_DEVICE_PROTOCOL + byFlagsReset) 'Flags
                End If

                arSnsrGnrlConf(1) = N2_OPEN_PROTOCOL         'Protocol
                arSnsrGnrlConf(2) = 0                        'Obsolete
                arSnsrGnrlConf(3) = 0                        'Obsolete
                arSnsrGnrlConf(4) = 255                      'Priority
                ' CByte raises OverflowException when a count exceeds 255.
                arSnsrGnrlConf(5) = CByte(m_nNumInps)      'NumInp
                arSnsrGnrlConf(6) = CByte(m_nNumOuts)      'NumOut
                arSnsrGnrlConf(7) = CByte(m_nNumAtts)      'NumAtt

                ' The three 2-byte values are stream offsets where the input, output and attribute
                ' blocks begin. With the ID check on, 2 inputs and 1 output give 30, 30 + 16 = 46,
                ' and 46 + 5 = 51.
                Dim headerOffset As Integer = 0
                If K_ENABLE_APPLICATION_ID_CHECK Then
                    headerOffset = 4
                End If
                ddb_size = 26 + headerOffset
                ExportManager.SwapBytes(BitConverter.GetBytes(CShort(ddb_size))).CopyTo(arSnsrGnrlConf, 8)
                ddb_size += m_nNumInps * 8
                ExportManager.SwapBytes(BitConverter.GetBytes(CShort(ddb_size))).CopyTo(arSnsrGnrlConf, 10)
                ddb_size += m_nNumOuts * 5
                ExportManager.SwapBytes(BitConverter.GetBytes(CShort(ddb_size))).CopyTo(arSnsrGnrlConf, 12)

                ' i is now 21, which is DIM_HEADER_SIZE.
                i += DIM_SNSR_GNRL_CONF_SIZE
                If bDebugOn Then
                    swDebugOutput.WriteLine("General configuration: " + ExportManager.ByteToHex(arSnsrGnrlConf))
                End If

                'DDB
                ReDim byTempCompiledStream(0 To appObj.FWDimension.CDB - 1)

                byTempDevInfo = New Byte(0 To 4) {}

                ' Reads m_oInputAddress, m_oInputEnable and m_arrFixObjItem, so it depends on the
                ' BuildItem run done earlier.
                byTempDevInfo = CompileDeviceInfo()
                Dim rawAppId As Byte()


                ' Skips the 5 device-info bytes, which are copied in later at DIM_HEADER_SIZE; i
                ' becomes 26.
                i += 5
                If (K_ENABLE_APPLICATION_ID_CHECK) Then
                    ' Drops the first two characters of ApplicationId and parses the rest as base
                    ' 16. Text that is not hex raises FormatException. Eight hex digits with the
                    ' top bit set become a negative Int32.
                    rawAppId = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToInt32(CType(appObj, JALBERIO.FX.Objects.Iom.IomObject).ApplicationId.Substring(2), 16)))
                    rawAppId.CopyTo(byTempCompiledStream, i)
                    ' Items then start at 30, which matches the first offset in the general
                    ' configuration.
                    i += 4

                    If (bDebugOn) Then
                        swDebugOutput.WriteLine("Application ID: " + ExportManager.ByteToHex(rawAppId))
                    End If
                End If

                If (bDebugOn) Then
                    swDebugOutput.WriteLine("Compile variable part: ")
                End If

                'For each input in the list add at the sensor stream the relative information
                Dim objItem As ObjectItem

                ' Blocks are appended in m_arrVarObjItem order (inputs, outputs, attributes). If
                ' the items need more room than CalculateCDBSize reserved, CopyTo raises
                ' ArgumentException.
                For Each objItem In Me.m_arrVarObjItem
                    byTempCpltSnsrStrm = pCompilerItem(objItem, bDebugOn, swDebugOutput)
                    byTempCpltSnsrStrm.CopyTo(byTempCompiledStream, i)
                    i += byTempCpltSnsrStrm.Length
                Next

                ' The fixed parts go into indexes 0–25, which the item loop never touches, so
                ' copying them last does not overwrite anything.
                arSnsrCDB.CopyTo(byTempCompiledStream, 0)
                arSnsrGnrlConf.CopyTo(byTempCompiledStream, 7)
                byTempDevInfo.CopyTo(byTempCompiledStream, DIM_HEADER_SIZE)

                If bDebugOn Then
                    swDebugOutput.Close()
                    swDebugOutput.Dispose()

                    msDebugOutput.Close()
                    msDebugOutput.Dispose()
                End If

                ' Checks the environment variable again rather than bDebugOn, so the hex dump is
                ' still written when the trace file could not be opened.
                If Not (String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DEBUG"))) Then
                    If Not (Directory.Exists("C:\_DEBUG\IOMCompile")) Then
                        Directory.CreateDirectory("C:\_DEBUG\IOMCompile")
                    End If
                    Dim devICEKEY As String = CType(appObj, JALBERIO.FX.Objects.Iom.IomObject).DeviceKey
                    Dim iomobjnm As Integer = CType(appObj, JALBERIO.FX.Objects.Iom.IomObject).IomObjNumber
                    Dim compilefilename As String = "C:\_DEBUG\IOMCompile\" & devICEKEY & "_" & iomobjnm.ToString() & "_OLD.txt"
                    ' A dump from an earlier compile of the same device key and object number is
                    ' deleted and replaced.
                    If (IO.File.Exists(compilefilename)) Then
                        IO.File.Delete(compilefilename)
                    End If
                    Dim info As New FileInfo(compilefilename)
                    Dim reportFile As StreamWriter = info.CreateText()
                    reportFile.Write(ExportManager.ByteToHex(byTempCompiledStream))
                    reportFile.Close()
                    reportFile.Dispose()
                End If

                Return byTempCompiledStream
            Finally
                ' Runs on both the return and exception paths; disposing a writer that was already
                ' closed above has no further effect.
                If swDebugOutput IsNot Nothing Then
                    swDebugOutput.Dispose()
                End If
                If msDebugOutput IsNot Nothing Then
                    msDebugOutput.Dispose()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Splits the object into what gets compiled. Connected inputs, outputs and attributes are
        ''' queued in m_arrVarObjItem in that order, which the offsets in the general configuration
        ''' rely on. Counts, lists and the address/enable inputs are reset at the start of each call.
        ''' </summary>
        Protected Sub BuildItem(ByVal appObj As JALBERIO.FX.Objects.AppObject)
            Dim input As Input
            Dim output As Output
            Dim attribute As JALBERIO.FX.Objects.Attribute

            Dim iomInput As IomInput
            Dim iomOutput As IomOutput

            m_nNumInps = 0
            m_nNumOuts = 0
            m_nNumAtts = 0
            m_arrFixObjItem.Clear()
            m_arrVarObjItem.Clear()
            m_oInputAddress = Nothing
            m_oInputEnable = Nothing
            ' Each call starts from the same fixed values, so repeated compiles do not build on
            ' earlier counts.
            m_nConnectedDevice = K_NUM_DEVICES
            m_nFixCDBLen = 5
            ' The device address always becomes entry 0 of the fixed list; CompileDeviceInfo reads
            ' that index.
            m_arrFixObjItem.Add(CType(appObj, JALBERIO.FX.Objects.Iom.IomObject).DeviceAddress)

            For Each input In appObj.Inputs
                iomInput = CType(input, IomInput)
                If iomInput.IsConnected Then
                    m_nNumInps += 1
                    m_arrVarObjItem.Add(input)
                Else
                    ' Only unconnected inputs are checked here. If several inputs match, the last
                    ' one in the loop wins.
                    If iomInput.Name = K_ADDRESS_INPUT_NAME And _
                        iomInput.CompatibleList.ToString().Trim() = K_ADDRESS_INPUT_COMPATIBLE_LIST Then
                        m_oInputAddress = iomInput
                    End If
                    If iomInput.Name = K_ENABLE_INPUT_NAME And _
                                             iomInput.CompatibleList.ToString().Trim() = K_ENABLE_INPUT_COMPATIBLE_LIST Then
                        m_oInputEnable = iomInput
                    End If

                End If
            Next

            For Each output In appObj.Outputs
                iomOutput = CType(output, IomOutput)
                If iomOutput.IsConnected Then
                    m_nNumOuts += 1
                    m_arrVarObjItem.Add(output)
                End If
            Next

            ' Attributes add to the attribute count only; their block size is added separately in
            ' CalculateCDBSize.
            For Each attribute In appObj.Attributes
                If (CType(attribute, IomAttribute).IsConnected) Then
                    m_nNumAtts += 1
                    m_arrVarObjItem.Add(attribute)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns 5 bytes: bytes 0–1 are the first two FWInfo.Raw bytes of the address input, byte
        ''' 2 is the device address, and bytes 3–4 are the first two FWInfo.Raw bytes of the enable
        ''' input. An input missing from BuildItem leaves its pair at zero.
        ''' </summary>
        Protected Function CompileDeviceInfo() As Byte()
            Dim byDevInfo() As Byte

            ReDim byDevInfo(0 To 4)
            If m_oInputAddress Is Nothing Then
                byDevInfo(0) = 0
                byDevInfo(1) = 0
            Else
                byDevInfo(0) = m_oInputAddress.FWInfo.Raw(0)
                byDevInfo(1) = m_oInputAddress.FWInfo.Raw(1)
            End If

            If m_oInputEnable Is Nothing Then
                byDevInfo(3) = 0
                byDevInfo(4) = 0
            Else
                byDevInfo(3) = m_oInputEnable.FWInfo.Raw(0)
                byDevInfo(4) = m_oInputEnable.FWInfo.Raw(1)
            End If

            ' Reading index 0 needs BuildItem to have run, because the list is empty otherwise;
            ' CByte raises OverflowException for an address above 255.
            byDevInfo(2) = CByte(m_arrFixObjItem(0))

            Return (byDevInfo)
        End Function

        ''' <summary>
        ''' Returns the stream length: 30 fixed bytes with the ID check (26 without it), plus 8
        ''' bytes per connected input and 5 per connected output, plus value length + 4 for each
        ''' connected attribute. Example: 2 inputs, 1 output and one 2-byte attribute give 30 + 16 +
        ''' 5 + 6 = 57.
        ''' </summary>
        Public Function CalculateCDBSize(ByVal appObj As JALBERIO.FX.Objects.AppObject) As Integer
            Dim iCalculatedCDBSize As Integer = 0

            BuildItem(appObj)
            'Added check for Sensor General Configuration
            If K_ENABLE_APPLICATION_ID_CHECK Then
                ' 30 = 7 header + 14 general configuration + 5 device-info + 4 application ID
                ' bytes.
                iCalculatedCDBSize = 30 + m_nNumInps * DIM_SNSR_INP_SIZE + m_nNumOuts * DIM_SNSR_OUT_SIZE
            Else
                iCalculatedCDBSize = 26 + m_nNumInps * DIM_SNSR_INP_SIZE + m_nNumOuts * DIM_SNSR_OUT_SIZE
            End If

            Dim att As IomAttribute

            ' Goes over appObj.Attributes again rather than the queued list, but takes the same
            ' connected attributes that BuildItem queued.
            For Each item As ObjectItem In appObj.Attributes
                att = CType(item, IomAttribute)
                If att IsNot Nothing And _
                        att.IsConnected Then
                    iCalculatedCDBSize += att.Value.Type.Length + 4
                End If
            Next

            Return (iCalculatedCDBSize)
        End Function

        ''' <summary>
        ''' Sums the sizes: 6 fixed; 2 bytes per output plus 2 more for each connected writable one;
        ''' connected output lengths twice; even padding; 14 fixed bytes; one bit per connected
        ''' input and per connected output, rounded up to whole bytes; and the length of every
        ''' input.
        ''' </summary>
        Public Function CalculateDDBSize(ByVal appObj As JALBERIO.FX.Objects.AppObject) As Integer
            Dim iCalculatedDDBSize As Integer
            Dim output As Output
            Dim item As ObjectItem
            Dim i As Integer = 0
            Dim numout As Integer = 0
            iCalculatedDDBSize = DDB_HEAD_FIX

            For Each output In appObj.Outputs
                If CType(output, IomOutput).IsConnected Then
                    If CType(output, IomOutput).IsWritable Then
                        numout += 1
                    End If

                End If
            Next

            ' Every output counts here, connected or not. Example: 3 outputs with one connected
            ' writable one give 6 + 6 + 2 = 14 so far.
            iCalculatedDDBSize += appObj.Outputs.Count * 2 + numout * 2


            For Each item In appObj.Outputs
                If CType(item, IomOutput).IsConnected Then
                    iCalculatedDDBSize += CType(item, IomOutput).Type.Length
                End If
            Next


            ' Pads to an even count; continuing the example with connected output lengths 2 and 4,
            ' 14 + 6 = 20 is already even.
            If iCalculatedDDBSize Mod 2 > 0 Then
                iCalculatedDDBSize += 1
            End If

            ' The example becomes 20 + 14 = 34, and adding the connected output lengths again
            ' gives 40.
            iCalculatedDDBSize += 8
            iCalculatedDDBSize += 6

            For Each item In appObj.Outputs
                If CType(item, IomOutput).IsConnected Then
                    iCalculatedDDBSize += CType(item, IomOutput).Type.Length
                End If
            Next

            For Each item In appObj.Inputs
                If CType(item, IomInput).IsConnected Then
                    i += 1
                End If
            Next

            ' VB / is floating division, so Floor((i + 7) / 8) rounds i/8 up: 3 inputs give 1
            ' byte, 0 inputs give 0, and 9 inputs give 2.
            iCalculatedDDBSize += Convert.ToInt32(Math.Floor((i + 7) / 8))


            numout = 0
            For Each outju As ObjectItem In appObj.Outputs
                ' Counted with the Connected property instead of IsConnected; in the example 2
                ' connected outputs add 1 byte.
                If CType(outju, IomOutput).Connected Then
                    numout += 1
                End If
            Next

            iCalculatedDDBSize += Convert.ToInt32(Math.Floor((numout + 7) / 8))

            ' Adds the type length of every input, connected or not. With 5 two-byte inputs, the
            ' example totals 40 + 1 + 1 + 10 = 52.
            For Each outju As ObjectItem In appObj.Inputs
                iCalculatedDDBSize += CType(outju, IomInput).Type.Length
            Next

            Return iCalculatedDDBSize
        End Function

        ''' <summary>
        ''' Returns the CompileObject stream as hex text, so it runs the same size calculation and
        ''' item rebuild.
        ''' </summary>
        Public Overrides Function ExportObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As String

            Dim toString As String = ExportManager.ByteToHex(CompileObject(appObj))

            Return toString
        End Function


        ''' <summary>
        ''' Compile all variable object item
        ''' </summary>
        ''' <example>
        ''' + INPUTS: 8 bytes
        ''' Example:
        '''    x  x  xx  x  xxx:  x   x   xxx   x:  xxx    x     x      x:    xxx    x     x      x:   xxx      x      x      x 
        ''' +--- Option (1 byte)									Option	
        '''  +--- Mode (2bits)										   Mode
        '''     			+- DevNr (1 byte)								      DevNr
        '''            	+--- ExtdRef (2 bytes)									   ExtdRef	
        '''                              	   	+- LogicalAddress (1 byte)											LogicalAddress
        '''										   		   +--- Reserved  [First byte] (2 bytes)						Reserved  [Last byte]
        '''                                            	                    	 +- Relinquish Default (4byte)                        Relinquish Default	
        '''                                             	                                                     	 +- Factor (1 byte)  
        ''' 
        ''' +  OUTPUTS: 5 byte
        ''' Example:
        '''         x  x  x       xxx          x      x       x 
        '''         +--- Option+Status (1 Byte)                               Option + Status
        '''           +--- 0100000b(Fix!)											LogicalAddress
        '''                             +--- Mode (3 bits)							Absolute Object Index
        '''                                +--- ObjectCount (5 bits)(only AOO only) Factor
        '''              					+--- DevNr (1 byte)
        '''                             	+--- ExtdRef(1 byte)
        '''                                          	+--- LogicalAddress (1 byte)
        '''                                               	       + Absolute object index( (1 byte)										
        '''                                                         	     + Factor (1 byte)  
        ''' ---------
        ''' +  ATTRIBUTE &lt;n&gt;:(4 byte + attribute length)
        ''' Example:
        '''          x  x  xxxxx  xxxxxxxx: ....
        '''          +--- 0100000b(Fix!)											OptionMode
        '''             +--- Device Address (1 byte)							DevAddr
        '''                  +--- Extended reference to the Attribute(1 byte)		ExtdRef
        '''                      +--- Attribute Type	(1 byte)										LogicalAddress
        '''                           +--- LengthValue (1 byte)							Length 
        '''                                 +--- Attribute Value (Variable)       value
        ''' 
        ''' </example>
        Private Function pCompilerItem(ByVal item As ObjectItem, ByVal needToLog As Boolean, ByVal sWriter As StreamWriter) As Byte()
            ' Byte 0 (option) and byte 3 are filled after the type-specific part, from the native
            ' type of the item, so every branch leaves those two bytes for later.
            Dim byTempCodeInp As Byte() = Nothing
            Dim nTempGtwyType As eNativeType
            Dim nTempOption As Integer
            Dim sLogging As String

            If TypeOf (item) Is Input Then
                byTempCodeInp = New Byte(0 To 7) {}
                byTempCodeInp(1) = CByte(&H20)
                ' The raw firmware reference is placed from index 4 onward, after the option,
                ' mode, logical address and byte-3 slots.
                item.FWInfo.Raw.CopyTo(byTempCodeInp, 4)
                byTempCodeInp(2) = Convert.ToByte(CType(item, IomInput).LogicalAddress)
                byTempCodeInp(7) = Convert.ToByte(CType(item, IomInput).Factor)

                If needToLog Then
                    sLogging = String.Format("INPUT objItem: {0} Opt/Mode/Device {1} ExtdRef {2} LogicalAddress {3} FActor {4}", item.Name, String.Format("{0:X2}", byTempCodeInp(1)), ExportManager.ByteToHex(item.FWInfo.Raw), String.Format("{0:X2}", byTempCodeInp(2)), String.Format("{0:X2}", byTempCodeInp(7)))
                    sWriter.WriteLine(sLogging)
                End If

            ElseIf TypeOf (item) Is Output Then
                'For all outputs
                byTempCodeInp = New Byte(0 To 4) {}
                Dim byTempWritable As Short = 0


                ' The writable bit &H80 is added on top of the mode bits; Convert.ToByte raises
                ' OverflowException if the sum exceeds 255.
                If CType(item, IomOutput).IsWritable Then byTempWritable = &H80

                If CType(item, IomOutput).IsAoo() Then
                    ' Example: a writable AOO output with OutputObjOffset 3 gives &H60 + &H80 + 3
                    ' = &HE3.
                    byTempCodeInp(1) = Convert.ToByte(&H60 + byTempWritable + CType(item, IomOutput).OutputObjOffset)
                Else
                    byTempCodeInp(1) = Convert.ToByte(&H20 + byTempWritable)
                End If
                ' AOO outputs carry their absolute object index in byte 2; all other outputs carry
                ' their logical address there.
                If CType(item, IomOutput).IsAoo() Then
                    byTempCodeInp(2) = Convert.ToByte(CType(item, IomOutput).AbsoluteObjIndex)
                Else
                    byTempCodeInp(2) = Convert.ToByte(CType(item, IomOutput).LogicalAddress)
                End If
                byTempCodeInp(4) = Convert.ToByte(CType(item, IomOutput).Factor)

                If needToLog Then
                    sLogging = String.Format("OUTPUT objItem: {0} Opt/Mode/Device {1} LogicalAddress/AbsoluteObjIndex {2} FActor {3}", item.Name, String.Format("{0:X2}", byTempCodeInp(1)), String.Format("{0:X2}", byTempCodeInp(2)), String.Format("{0:X2}", byTempCodeInp(4)))
                    sWriter.WriteLine(sLogging)
                End If

            ElseIf TypeOf (item) Is JALBERIO.FX.Objects.Attribute Then
                ' The block is 4 header bytes plus the value bytes, which are copied in from index
                ' 4.
                byTempCodeInp = New Byte(0 To 4 + item.Type.Length - 1) {}
                'For each attribute
                byTempCodeInp(1) = CByte(&H20)

                ' For names containing "_Units", the integer part of the value is mapped through
                ' SNVTTypeBuilder.GetFactor, and that factor is what gets encoded.
                If (item.Name.Contains("_Units")) Then
                    Dim SNVSTTypeBuilder As SNVTTypeBuilder = SNVTTypeBuilder.GetInstance("")
                    Dim attr As JALBERIO.FX.Objects.Attribute = CType(item, JALBERIO.FX.Objects.Attribute)
                    Dim d As Integer = CInt(attr.Value.ToSingle())

                    Dim factor As Integer = SNVSTTypeBuilder.GetFactor(d.ToString())
                    Dim OldValue As JALBERIO.Common.Types.Value = attr.Value
                    ' The factor is put on the attribute only for ValueToRaw. OldValue is put back
                    ' right after, so the object keeps its original value once the call returns
                    ' normally.
                    attr.Value = CType(attr.Type.CreateValue(factor), JALBERIO.Common.Types.Value)

                    Dim aunit As Byte() = JALBERIO.Common.Items.Converter.ValueToRaw(attr, True)
                    aunit.CopyTo(byTempCodeInp, 4)
                    attr.Value = OldValue
                Else
                    Dim aunit As Byte() = JALBERIO.Common.Items.Converter.ValueToRaw(item, True)
                    aunit.CopyTo(byTempCodeInp, 4)
                End If
                byTempCodeInp(2) = Convert.ToByte(CType(item, IomAttribute).LogicalAddress)

                If needToLog Then
                    Dim strTemp As String = String.Format("Attribute objItem: {0} Opt/Mode/Device {1} LogicalAddress {2} ", _
                                                        item.Name, _
                                                        String.Format("{0:X2}", byTempCodeInp(1)), _
                                                        String.Format("{0:X2}", byTempCodeInp(2)))
                    sWriter.WriteLine(strTemp)
                End If
            End If

            ' The high nibble of the option is &H20 for permanent items and &H10 for others, or
            ' &H30 for AOO outputs; attributes use MappedOnPermanentInput instead.
            nTempOption = 0
            If TypeOf (item) Is Input Then
                nTempOption += Convert.ToInt32(IIf(CType(item, IomInput).IsPermanent, &H20, &H10))
            ElseIf TypeOf (item) Is Output Then
                If CType(item, IomOutput).IsAoo Then
                    nTempOption += Convert.ToInt32(&H30)
                Else
                    nTempOption += Convert.ToInt32(IIf(item.IsPermanent, &H20, &H10))
                End If
            Else
                nTempOption += Convert.ToInt32(IIf(CType(item, IomAttribute).MappedOnPermanentInput, &H20, &H10))
            End If


            If TypeOf (item) Is Input Then
                nTempGtwyType = SNVTTypeBuilder.GetNativeType(CType(item, IomInput).Type.TypeName, Convert.ToInt16(CType(item, IomInput).Type.Length))
            Else
                nTempGtwyType = SNVTTypeBuilder.GetNativeType(item.Type.TypeName, Convert.ToInt16(item.Type.Length))
            End If
            ' The low bits encode the native type, for example SN2 adds 2, so a permanent SN2
            ' input gets option &H22. Types not listed here add nothing, the same as FLOAT.
            Select Case nTempGtwyType
                Case eNativeType.FLOAT, eNativeType.DOUBLE, eNativeType.NVO_DPRESS
                    nTempOption += 0
                Case eNativeType.SN1, eNativeType.UN1, eNativeType.Binary
                    nTempOption += 1
                Case eNativeType.SN2, eNativeType.UN2
                    nTempOption += 2
                Case eNativeType.SN4
                    nTempOption += 3
                Case eNativeType.UN4
                    nTempOption += 4
                Case eNativeType.VarStr, eNativeType.FixStr
                    nTempOption += 5
                Case eNativeType.STE
                    nTempOption += 7
            End Select

            byTempCodeInp(0) = Convert.ToByte(nTempOption)
            ' Only STE types store their type length in byte 3; every other type writes 0 there.
            If nTempGtwyType = eNativeType.STE Then
                If TypeOf (item) Is Input Then
                    byTempCodeInp(3) = Convert.ToByte(CType(item, IomInput).Type.Length)
                Else
                    byTempCodeInp(3) = Convert.ToByte(item.Type.Length)
                End If
            Else
                byTempCodeInp(3) = CByte(0)
            End If

            If needToLog Then
                sLogging = String.Format("Complete stream objItem: {0} stream {1} ", item.Name, ExportManager.ByteToHex(byTempCodeInp))
                sWriter.WriteLine(sLogging)
            End If

            Return byTempCodeInp
        End Function
    End Class
End Namespace
