' Turns an XTXP application object into its binary configuration block (CDB) by writing a
' seven-byte header, the fixed fields at offsets 7 to 24, and then variable per-point sections.
' CompileObject first stores the object in the field oXTXP, which every private helper reads, and
' then computes the CDB and DDB lengths for the header. The variable sections are appended in a
' fixed order, tracked by lastCDBByte, and that order must match the sum in _calculateCDBLength so
' that the last byte lands exactly at the end of the array. The helper functions pack per-point
' attributes into bit masks or byte blocks.
Imports JALBERIO.Common.Items
Imports JALBERIO.FX
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Compilers.Objects
Imports JALBERIO.FX.Objects


Namespace JALBERIO.FX.Compilers
Public Class XTXPObjectCompiler
    Inherits NativeObjectCompiler

    Const DIM_CDB_XTXP_CDB_SIZE As Integer = 2
    Const DIM_CDB_XTXP_DDB_SIZE As Integer = 2
    Const DIM_CDB_XTXP_HEADER As Integer = 7
    Const DIM_CDB_XTXP_NUM_POINTS As Integer = 1 'On 10 bits
    Const DIM_CDB_XTXP_SPARE As Integer = 4

    ''' <summary>
    ''' Size of the fixed part of the CDB (offsets 0 to 24, header included); lastCDBByte starts
    ''' here and _calculateCDBLength adds the variable sections to it.
    ''' </summary>
    Const XTXP_CDB_FIXED_DIM As Short = 25
    ''' <summary>
    ''' This constant and the next one are only addends in the DDB total in _calculateDDBLength.
    ''' </summary>
    Const XTXP_DDB_FIXED_DIM As Short = 6
    Const XTXP_SHDB_FIXED_DIM As Short = 26

    ''' <summary>
    ''' Total CDB length, set by _calculateCDBLength and used both as the header's CDB length and as
    ''' the array size; as a Byte it limits the whole block to 255 bytes.
    ''' </summary>
    Dim mshCDBLen As Byte
    ''' <summary>
    ''' Object being compiled, assigned at the start of each CompileObject call and read by every
    ''' helper, so the helpers are valid only during that call.
    ''' </summary>
    Dim oXTXP As XTXPObject
    Dim moModules As XPModules


    ''' <summary>
    ''' Returns the complete CDB, with the header occupying its first seven bytes, so the CDB length
    ''' written in the header counts the header too.
    ''' </summary>
    Public Overrides Function CompileObject(ByVal appObj As AppObject) As Byte()
        Dim dDB(DIM_CDB_XTXP_CDB_SIZE - 1) As Byte
        Dim oByte() As Byte

        Dim bCDB() As Byte

        Dim bHeader() As Byte
        Dim shHeaderSize As Integer = 7
        ' Write cursor for the variable sections; each section advances it by exactly the size
        ' that _calculateCDBLength reserved for it.
        Dim lastCDBByte As Byte = XTXP_CDB_FIXED_DIM

        oXTXP = appObj
        ' Must run after oXTXP is set and before bCDB is dimensioned, because mshCDBLen sizes the
        ' array.
        Call _calculateCDBLength()
        Dim shDDBLen As Short = _calculateDDBLength()

        '7 bytes CDB Header
        '1 byte Spare
        '2 bytes ID software
        '2 bytes CDB Length
        '2 bytes DDB Length
        ReDim bHeader(shHeaderSize - 1)
        ' Spare byte of the header.
        bHeader(0) = 0


        ' Each header value goes through BitConverter.GetBytes and ExportManager.SwapBytes before
        ' being copied into its two-byte slot (offsets 1, 3 and 5).
        dDB = ExportManager.SwapBytes(BitConverter.GetBytes(CType(oXTXP, NativeObject).FwID))
        dDB.CopyTo(bHeader, 1)

        ' Widened to Short so that GetBytes yields two bytes for the two-byte length slot.
        dDB = ExportManager.SwapBytes(BitConverter.GetBytes(CType(mshCDBLen, Short)))
        dDB.CopyTo(bHeader, 3)

        dDB = ExportManager.SwapBytes(BitConverter.GetBytes(shDDBLen))
        dDB.CopyTo(bHeader, 5)

        'Compile CDB
        ReDim bCDB(mshCDBLen - 1)
        ' The header fills CDB offsets 0 to 6, and point counts follow at 7 to 11, one byte each.
        bHeader.CopyTo(bCDB, 0)

        bCDB(7) = oXTXP.NumDIs
        bCDB(8) = oXTXP.NumDOs
        bCDB(9) = oXTXP.NumAIs
        bCDB(10) = oXTXP.NumAOs
        bCDB(11) = oXTXP.NumberOfCounters

        Dim iLen As Integer

        ' Priority fills offset 12 and N2_Address fills offset 13.
        Dim oAttribute As JALBERIO.FX.Objects.Attribute = oXTXP.Attributes("Priority")
        oByte = Converter.ValueToRaw(oAttribute, True)
        oByte.CopyTo(bCDB, 12)

        oAttribute = oXTXP.Attributes("N2_Address")
        oByte = Converter.ValueToRaw(oAttribute, True)
        oByte.CopyTo(bCDB, 13)

        'get Info
        oByte = ExportManager.HexToByte(oXTXP.XTIOMAP)
        ' XTIOMAP, XTIOTYP and XTIOMOD are converted from hex text and placed at offsets 14, 15
        ' and 16.
        oByte.CopyTo(bCDB, 14)
        oByte = ExportManager.HexToByte(oXTXP.XTIOTYP)
        oByte.CopyTo(bCDB, 15)
        oByte = ExportManager.HexToByte(oXTXP.XTIOMOD)
        oByte.CopyTo(bCDB, 16)

        'Full options info
        oAttribute = oXTXP.Attributes("Powerline_Freq")
        oByte = Converter.ValueToRaw(oAttribute, True)

        Dim iLen1, iLen2 As Integer
        Dim stName() As String

        ' Powerline_Freq's first raw byte becomes bit 0 and Behaviour_OnCommFailure's becomes bit
        ' 1; the two bits stay separate only while each raw value is 0 or 1.
        Dim bFullOptions As Byte = oByte(0)

        oAttribute = oXTXP.Attributes("Behaviour_OnCommFailure")
        oByte = Converter.ValueToRaw(oAttribute, True)
        bFullOptions = bFullOptions Or (oByte(0) << 1)
        bCDB(17) = bFullOptions

        'Max Time Between Comm
        oAttribute = oXTXP.Attributes("MaxTimeBetweenComm")
        oByte = Converter.ValueToRaw(oAttribute, True)
        ' The next field starts at offset 20, so this raw value has offsets 18 and 19.
        oByte.CopyTo(bCDB, 18)

        'Digital Output Pulse Time
        oAttribute = oXTXP.Attributes("DO_PulseTime")
        oByte = Converter.ValueToRaw(oAttribute, True)
        oByte.CopyTo(bCDB, 20)

        ' Offsets 21 to 24 are written as zero, which completes the 25-byte fixed part.
        bCDB(21) = 0
        bCDB(22) = 0
        bCDB(23) = 0
        bCDB(24) = 0

        Dim bAOConfig(2) As Byte
        ' Analog output section, three bytes per point: two raw firmware bytes from the connected
        ' input, then the factor of that connection's root source type.
        If oXTXP.NumAOs > 0 Then
            bAOConfig(0) = 0
            bAOConfig(1) = 0
            bAOConfig(2) = 0
            ' Only the first module's output points are scanned here, and each analog one writes a
            ' block, so the count written follows that module rather than NumAOs.
            For Each ao As XPOutputPoint In oXTXP.ExpModules(0).XPOutputPoints
                If ao.PointType = ePortType.Analog Then
                    If ao.Input.Connected Then
                        ao.Input.FWInfo.Raw.CopyTo(bAOConfig, 0)
                        bAOConfig(2) = JALBERIO.FX.Objects.Connector.GetRootSource(ao.Input).Type.TypeInfo.Factor
                    Else
                        ' An unconnected analog output still takes its three bytes, all of them
                        ' zero, so later offsets keep their place.
                        bAOConfig(0) = 0
                        bAOConfig(1) = 0
                        bAOConfig(2) = 0
                    End If
                    bAOConfig.CopyTo(bCDB, lastCDBByte)
                    lastCDBByte += 3
                End If
            Next
        End If


        Dim bDOConfig(1) As Byte
        If oXTXP.NumDOs > 0 Then
            bDOConfig(0) = 0
            bDOConfig(1) = 0

            ' Digital output section, two bytes per point, scanning every module in order; an
            ' unconnected point writes two zero bytes.
            For Each ex As XPModule In oXTXP.ExpModules
                For Each dout As XPOutputPoint In ex.XPOutputPoints
                    If dout.PointType = ePortType.Digital Then
                        If dout.Input.Connected Then
                            dout.Input.FWInfo.Raw.CopyTo(bDOConfig, 0)
                        Else
                            bDOConfig(0) = 0
                            bDOConfig(1) = 0
                        End If
                        bDOConfig.CopyTo(bCDB, lastCDBByte)
                        lastCDBByte += 2
                    End If
                Next
            Next
        End If


        If oXTXP.NumAIs > 0 Then
            ' Every analog input point of the first module is written as a 14-byte block, so that
            ' module may hold no more analog inputs than NumAIs.
            Dim bAIConfig(14 * oXTXP.NumAIs - 1) As Byte
            iLen = 0
            For Each ai As XPInputPoint In oXTXP.ExpModules(0).XPInputPoints
                If ai.PointType = ePortType.Analog Then
                    _build_AIConfig(ai).CopyTo(bAIConfig, iLen)
                    iLen += 14
                End If
            Next

            bAIConfig.CopyTo(bCDB, lastCDBByte)
            lastCDBByte += CByte(14 * oXTXP.NumAIs)
        End If

        'DI Configuration
        Dim bDIConfig As Byte = 0
        ' Names of up to four modules, with unused slots left as empty strings so that the pair
        ' tests below never match a missing module.
        ReDim stName(3)
        stName(0) = ""
        stName(1) = ""
        stName(2) = ""
        stName(3) = ""
        For i As Integer = 0 To oXTXP.ExpModules.Count - 1
            stName(i) = oXTXP.ExpModules(i).Name
        Next

        Dim shNumEnable As Integer = 0
        iLen2 = oXTXP.NumDIs
        If oXTXP.NumDIs > 0 Then
            ' First DI byte: for XP104C or XP105C it is that module's contact-type mask, and its
            ' DIs are subtracted from the remaining count. For example, NumDIs 8 with 4 DIs on
            ' module 0 leaves 4, so the second byte is built from module 1.
            If stName(0) = "XP104C" Or stName(0) = "XP105C" Then
                bDIConfig = _build_DIConfig(oXTXP.ExpModules(0))
                iLen2 -= oXTXP.ExpModules(0).NumDIs
                shNumEnable = 1
            Else
                bDIConfig = 0
                ' Any two-module combination of XP106 and XP107 in the first two slots sets
                ' shNumEnable to 2, so the second DI byte is taken from the third module.
                If (stName(0) = "XP106" And stName(1) = "XP106") _
                        Or (stName(0) = "XP107" And stName(1) = "XP107") _
                        Or (stName(0) = "XP106" And stName(1) = "XP107") _
                        Or (stName(0) = "XP107" And stName(1) = "XP106") Then
                    shNumEnable = 2
                End If
            End If
            bCDB(lastCDBByte) = bDIConfig
            lastCDBByte += 1
            ' When the first module was not XP104C or XP105C, iLen2 still equals NumDIs, so the
            ' second byte is always built whenever DIs exist.
            If iLen2 > 0 Then
                If shNumEnable = 2 Then
                    bDIConfig = _build_DIConfig(oXTXP.ExpModules(2))
                Else
                    bDIConfig = _build_DIConfig(oXTXP.ExpModules(1))
                End If
            Else
                bDIConfig = 0
            End If
            bCDB(lastCDBByte) = bDIConfig
            lastCDBByte += 1
        End If

        If oXTXP.NumberOfCounters > 0 Then
            Dim bDIPrescaler() As Byte = _build_DIPrescaler()
            Array.Copy(bDIPrescaler, 0, bCDB, lastCDBByte, Math.Min(bDIPrescaler.Length, CInt(oXTXP.NumberOfCounters)))
            ' Advances by NumberOfCounters; at most that many of the first module's prescaler
            ' bytes are copied.
            lastCDBByte += oXTXP.NumberOfCounters
        End If

        If oXTXP.NumAOs > 0 Then
            Dim bAOConfig1(1) As Byte
            ' Two bytes of analog output type configuration follow the counter prescalers.
            bAOConfig1 = _build_AOConfig()
            bAOConfig1.CopyTo(bCDB, lastCDBByte)
            lastCDBByte += 2
        End If

        'DO Configuration
        Dim bDOConfig1 As Byte = 0
        shNumEnable = 0
        iLen1 = oXTXP.NumDOs
        If oXTXP.NumDOs > 0 Then
            ' First DO byte: it is zero for XP102 or XP105C (shNumEnable stays 0 and no DOs are
            ' subtracted), a combined mask for an XP106/XP107 pair in slots 0 and 1, and otherwise
            ' module 0's mask.
            If stName(0) = "XP102" Or stName(0) = "XP105C" Then
                bDOConfig1 = 0
            ElseIf (stName(0) = "XP106" And stName(1) = "XP106") _
                    Or (stName(0) = "XP107" And stName(1) = "XP107") _
                    Or (stName(0) = "XP106" And stName(1) = "XP107") _
                    Or (stName(0) = "XP107" And stName(1) = "XP106") Then
                bDOConfig1 = _build_DOConfig(oXTXP.ExpModules(0), oXTXP.ExpModules(1))
                shNumEnable = 2
                iLen1 = iLen1 - oXTXP.ExpModules(0).NumDOs - oXTXP.ExpModules(1).NumDOs
            Else
                bDOConfig1 = _build_DOConfig(oXTXP.ExpModules(0))
                shNumEnable = 1
                iLen1 -= oXTXP.ExpModules(0).NumDOs
            End If
            bCDB(lastCDBByte) = bDOConfig1
            lastCDBByte += 1
            If iLen1 > 0 Then
                ' For the second DO byte the search starts at module 1 when the first byte used at
                ' most one module, pairing modules 1 and 2 if both are XP106/XP107.
                If shNumEnable = 0 Or shNumEnable = 1 Then
                    If (stName(1) = "XP106" And stName(2) = "XP106") _
                 Or (stName(1) = "XP107" And stName(2) = "XP107") _
                 Or (stName(1) = "XP106" And stName(2) = "XP107") _
                 Or (stName(1) = "XP107" And stName(2) = "XP106") Then
                        bDOConfig1 = _build_DOConfig(oXTXP.ExpModules(1), oXTXP.ExpModules(2))
                    Else
                        bDOConfig1 = _build_DOConfig(oXTXP.ExpModules(1))
                    End If
                ElseIf shNumEnable = 2 Then
                    ' After a pair in slots 0 and 1, the second byte comes from modules 2 and 3
                    ' when they also form an XP106/XP107 pair, otherwise from module 2 alone.
                    If (stName(2) = "XP106" And stName(3) = "XP106") _
                            Or (stName(2) = "XP107" And stName(3) = "XP107") _
                            Or (stName(2) = "XP106" And stName(3) = "XP107") _
                            Or (stName(2) = "XP107" And stName(3) = "XP106") Then
                        bDOConfig1 = _build_DOConfig(oXTXP.ExpModules(2), oXTXP.ExpModules(3))
                    Else
                        bDOConfig1 = _build_DOConfig(oXTXP.ExpModules(2))
                    End If
                End If
            Else
                bDOConfig1 = 0
            End If
            bCDB(lastCDBByte) = bDOConfig1
            lastCDBByte += 1

        End If

        Return bCDB

    End Function

    Public Overrides Function ExportObject(ByVal appObj As AppObject) As String
        ' No text export exists for this object; callers receive Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Sums the variable section sizes in the order CompileObject writes them. For example, 1 AO, 4
    ''' DOs, 2 AIs, 8 DIs and 2 counters give 25 + 3 + 8 + 28 + 2 + 2 + 2 + 2 = 72 bytes.
    ''' </summary>
    Private Sub _calculateCDBLength()
        Dim numAO As Short = 0
        Dim numPulseCounter As Short
        Dim numDIEnableBytes As Short = 0
        Dim numDIConfBytes As Short = 0
        Dim numDOEnableBytes As Short = 0
        Dim numDOConfBytes As Short = 0

        If oXTXP.NumAOs > 0 Then
            numAO = 2
        End If
        If oXTXP.NumDIs > 0 Then
            numDIEnableBytes = 1
            numDIConfBytes = 1
        End If
        If oXTXP.NumDOs > 0 Then
            numDOEnableBytes = 1
            numDOConfBytes = 1
        End If

        ' The DI, AO and DO configuration bytes are counted once per kind, whatever the number of
        ' points, and only when that kind has any points.
        numPulseCounter = 3 * oXTXP.NumAOs _
                + 2 * oXTXP.NumDOs _
                + 14 * oXTXP.NumAIs _
                + numDIEnableBytes _
                + numDIConfBytes _
                + oXTXP.NumberOfCounters _
                + numAO _
                + numDOEnableBytes _
                + numDOConfBytes

        mshCDBLen = XTXP_CDB_FIXED_DIM + numPulseCounter

    End Sub

    ''' <summary>
    ''' Computes the DDB length written in the header from point counts alone. For example, 8 DIs, 2
    ''' AIs, 2 counters and 1 AO give 6 + 52 + 26 + 14 = 98.
    ''' </summary>
    Private Function _calculateDDBLength() As Short
        Dim shDDBLen As Short
        Dim numAI As Short = 0
        Dim numAO As Short = 0


        If oXTXP.NumAIs = 0 Then
            ' Without analog inputs this reduces to 3·DIs + 6·counters.
            numAI = 2 * (oXTXP.NumDIs + oXTXP.NumberOfCounters) + oXTXP.NumDIs + 4 * oXTXP.NumberOfCounters
        Else
            ' With analog inputs it expands to 3·DIs + 6·AIs + 6·counters + 4, so adding the first
            ' AI adds 10 and each later one adds 6.
            numAI = 2 * (oXTXP.NumDIs + oXTXP.NumAIs + 1 + oXTXP.NumberOfCounters) + oXTXP.NumDIs + 4 * oXTXP.NumAIs + 2 + 4 * oXTXP.NumberOfCounters
        End If

        numAO = 2 * oXTXP.NumAOs + 2 * oXTXP.NumAIs + 4 * oXTXP.NumberOfCounters

        shDDBLen = XTXP_DDB_FIXED_DIM + numAI + XTXP_SHDB_FIXED_DIM + numAO
        Return shDDBLen
    End Function

    ''' <summary>
    ''' Builds one 14-byte analog input block. Byte 0 holds SensorType and byte 1 holds the flags.
    ''' Offsets 2 to 13 hold six two-byte values, in this order: High_Range, Low_Range,
    ''' High_Alarm_Limit, Low_Alarm_Limit, Diff_Alarm_Limit and Filter_Constant.
    ''' </summary>
    Private Function _build_AIConfig(ByVal AIpoint As XPInputPoint) As Byte()
        Dim bConfig(13) As Byte
        Dim iLen As Byte = 0
        Dim oByte(1) As Byte
        With CType(AIpoint.PointAttributes("SensorType"), StandardAttribute)
            bConfig(iLen) = CByte(.Value.ToSingle())
        End With

        iLen += 1

        With CType(AIpoint.PointAttributes("Suppression"), StandardAttribute)
            ' Flag bits in byte 1: Suppression is bit 7, Range bit 6, Alarm bit 5 and Square_root
            ' bit 4; each needs the value 0 or 1.
            bConfig(iLen) = bConfig(iLen) Or (CByte(.Value.ToSingle()) << 7)
        End With

        With CType(AIpoint.PointAttributes("Range"), StandardAttribute)
            bConfig(iLen) = bConfig(iLen) Or (CByte(.Value.ToSingle()) << 6)
        End With
        With CType(AIpoint.PointAttributes("Alarm"), StandardAttribute)
            bConfig(iLen) = bConfig(iLen) Or (CByte(.Value.ToSingle()) << 5)
        End With
        With CType(AIpoint.PointAttributes("Square_root"), StandardAttribute)
            bConfig(iLen) = bConfig(iLen) Or (CByte(.Value.ToSingle()) << 4)
        End With
        With CType(AIpoint.PointAttributes("Unit_of_measure"), StandardAttribute)
            ' Unit_of_measure is ORed in unshifted, so it must fit in bits 0 to 3 to leave the
            ' flags intact.
            bConfig(iLen) = bConfig(iLen) Or CByte(.Value.ToSingle())
        End With

        iLen += 1

        With CType(AIpoint.PointAttributes("High_Range"), StandardAttribute)
            ' A zero value is written as two zero bytes without calling Converter.ToShortFloat.
            If .Value.ToSingle() = 0 Then
                oByte(0) = 0
                oByte(1) = 0
            Else
                oByte = Converter.ToShortFloat(.Value.ToSingle())
            End If

        End With
        ' The converter's two bytes are stored in reverse order, element 1 first; every value
        ' field that follows does the same.
        bConfig(iLen) = oByte(1)
        bConfig(iLen + 1) = oByte(0)

        iLen += 2

        With CType(AIpoint.PointAttributes("Low_Range"), StandardAttribute)
            If .Value.ToSingle() = 0 Then
                oByte(0) = 0
                oByte(1) = 0
            Else
                oByte = Converter.ToShortFloat(.Value.ToSingle())
            End If
        End With
        bConfig(iLen) = oByte(1)
        bConfig(iLen + 1) = oByte(0)

        iLen += 2

        With CType(AIpoint.PointAttributes("High_Alarm_Limit"), StandardAttribute)
            If .Value.ToSingle() = 0 Then
                oByte(0) = 0
                oByte(1) = 0
            Else
                oByte = Converter.ToShortFloat(.Value.ToSingle())
            End If
        End With
        bConfig(iLen) = oByte(1)
        bConfig(iLen + 1) = oByte(0)

        iLen += 2

        With CType(AIpoint.PointAttributes("Low_Alarm_Limit"), StandardAttribute)
            If .Value.ToSingle() = 0 Then
                oByte(0) = 0
                oByte(1) = 0
            Else
                oByte = Converter.ToShortFloat(.Value.ToSingle())
            End If
        End With
        bConfig(iLen) = oByte(1)
        bConfig(iLen + 1) = oByte(0)

        iLen += 2

        With CType(AIpoint.PointAttributes("Diff_Alarm_Limit"), StandardAttribute)
            If .Value.ToSingle() = 0 Then
                oByte(0) = 0
                oByte(1) = 0
            Else
                oByte = Converter.ToShortFloat(.Value.ToSingle())
            End If
        End With
        bConfig(iLen) = oByte(1)
        bConfig(iLen + 1) = oByte(0)

        iLen += 2

        With CType(AIpoint.PointAttributes("Filter_Constant"), StandardAttribute)
            If .Value.ToSingle() = 0 Then
                oByte(0) = 0
                oByte(1) = 0
            Else
                oByte = Converter.ToShortFloat(.Value.ToSingle())
            End If
        End With
        bConfig(iLen) = oByte(1)
        bConfig(iLen + 1) = oByte(0)

        Return bConfig
    End Function

    ''' <summary>
    ''' Builds a contact-type bit mask in which the n-th input point of the module sets bit n when
    ''' its ContactType is 1. For example, the values 1, 1, 0, 1 give 1 + 2 + 8 = 11. Every input
    ''' point is counted, whatever its type.
    ''' </summary>
    Private Function _build_DIConfig(ByVal oModule As XPModule) As Byte
        Dim bDIConfig As Byte
        Dim iCount As Integer
        Dim iRes As Integer

        bDIConfig = 0
        iCount = 0
        For Each pDI As XPInputPoint In oModule.XPInputPoints
            iRes = (CType(pDI.PointAttributes("ContactType"), StandardAttribute).Value.ToSingle() * (2 ^ iCount))
            bDIConfig = bDIConfig Or CByte(iRes)
            iCount += 1
        Next
        Return bDIConfig
    End Function

    ''' <summary>
    ''' Same mask, but the second module's points continue the bit numbering after the first
    ''' module's points.
    ''' </summary>
    Private Function _build_DIConfig(ByVal oModule1 As XPModule, ByVal oModule2 As XPModule) As Byte
        Dim bDIConfig As Byte
        Dim iCount As Integer
        Dim iRes As Integer

        bDIConfig = 0
        iCount = 0
        For Each pDI As XPInputPoint In oModule1.XPInputPoints
            iRes = (CType(pDI.PointAttributes("ContactType"), StandardAttribute).Value.ToSingle() * (2 ^ iCount))
            bDIConfig = bDIConfig Or CByte(iRes)
            iCount += 1
        Next
        For Each pDI As XPInputPoint In oModule2.XPInputPoints
            iRes = (CType(pDI.PointAttributes("ContactType"), StandardAttribute).Value.ToSingle() * (2 ^ iCount))
            bDIConfig = bDIConfig Or CByte(iRes)
            iCount += 1
        Next
        Return bDIConfig
    End Function

    ''' <summary>
    ''' Collects the Prescaler value of each digital input of the first module, in order; the array
    ''' has NumDIs entries, so that module may hold no more digital inputs than that.
    ''' </summary>
    Private Function _build_DIPrescaler() As Byte()
        Dim oAttr As StandardAttribute

        Dim bDIPrescaler(oXTXP.ExpModules(0).NumDIs - 1) As Byte
        Dim bRes As Byte
        Dim iCount As Integer = 0

        For Each dinput As XPInputPoint In oXTXP.ExpModules(0).XPInputPoints

            If dinput.PointType = ePortType.Digital Then
                oAttr = CType(dinput.PointAttributes("Prescaler"), StandardAttribute)
                bRes = CByte(oAttr.Value.ToSingle())
                bDIPrescaler(iCount) = bRes
                iCount += 1
            End If
        Next
        Return bDIPrescaler

    End Function


    ''' <summary>
    ''' Packs the first module's output Type values as two-bit fields into the high nibble of byte
    ''' 0, and byte 1 stays zero. For example, Types 1 and 2 give 0x10 OR 0x80, which is 0x90.
    ''' </summary>
    Private Function _build_AOConfig() As Byte()
        Dim bAOConfig(1) As Byte
        Dim iRes As Integer
        Dim iCount As Integer

        bAOConfig(0) = 0
        bAOConfig(1) = 0
        iCount = 0
        For Each aout As XPOutputPoint In oXTXP.ExpModules(0).XPOutputPoints
            iRes = (CType(aout.PointAttributes("Type"), StandardAttribute).Value.ToSingle() * (4 ^ iCount))
            bAOConfig(0) = bAOConfig(0) Or (CByte(iRes) << 4)
            iCount += 1
        Next
        Return bAOConfig
    End Function

    ''' <summary>
    ''' Single-module contact-type mask placed in the high nibble, where output point n sets bit n +
    ''' 4. For example, the values 1, 0, 1 give 5, which shifts to 0x50.
    ''' </summary>
    Private Function _build_DOConfig(ByVal oModule As XPModule) As Byte
        Dim bDOConfig As Byte
        Dim iCount As Integer
        Dim iRes As Integer

        bDOConfig = 0
        iCount = 0
        For Each pDO As XPOutputPoint In oModule.XPOutputPoints
            iRes = (CType(pDO.PointAttributes("ContactType"), StandardAttribute).Value.ToSingle() * (2 ^ iCount))
            bDOConfig = bDOConfig Or CByte(iRes << 4)
            iCount += 1
        Next
        Return bDOConfig
    End Function

    ''' <summary>
    ''' Two-module mask that is not shifted: the first module's points fill the low bits and the
    ''' second module's points continue from there.
    ''' </summary>
    Private Function _build_DOConfig(ByVal oModule1 As XPModule, ByVal oModule2 As XPModule) As Byte
        Dim bDOConfig As Byte
        Dim iCount As Integer
        Dim iRes As Integer

        bDOConfig = 0
        iCount = 0
        For Each pDO As XPOutputPoint In oModule1.XPOutputPoints
            iRes = (CType(pDO.PointAttributes("ContactType"), StandardAttribute).Value.ToSingle() * (2 ^ iCount))
            bDOConfig = bDOConfig Or CByte(iRes)
            iCount += 1
        Next
        For Each pDO As XPOutputPoint In oModule2.XPOutputPoints
            iRes = (CType(pDO.PointAttributes("ContactType"), StandardAttribute).Value.ToSingle() * (2 ^ iCount))
            bDOConfig = bDOConfig Or CByte(iRes)
            iCount += 1
        Next
        Return bDOConfig
    End Function
End Class
End Namespace
