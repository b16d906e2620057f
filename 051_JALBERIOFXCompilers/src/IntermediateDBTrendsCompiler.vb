' Compiles the trend configuration into a TrendsArea with ID 67. The area holds a 6-byte header, a
' table of 4-byte section descriptors, the trended variables info, trend strings and trend event
' notification sections, and a trailing event parameter table. CompileTrends builds the three
' sections first so their lengths are known, then writes each section's type code and running byte
' offset into the descriptor table in that order. Section content comes from inherited builders
' such as CompileTrendsDescriptor, CompileTrendStrings and CompileTreatmentsDescriptor, and this
' class writes the counts and variable references around them.
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Trends
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Devices

Namespace JALBERIO.FX.Compilers


    ''' <summary>
    ''' Offsets and counts are UInt16 values from BitConverter passed through
    ''' ExportManager.SwapBytes, and Convert.ToUInt16 throws OverflowException above 65535.
    ''' </summary>
    Public Class IntermediateDBTrendsCompiler
        Inherits TrendsCompiler

#Region " Class Constants "

        Private Const INTERMEDIATE_DB_TREND_AREA_ID As Short = 67
        Private Const TREND_AREA_DESCRIPTION As String = "Trend Table"
        Private Const TREND_VARIABLES_INFO As Byte = &H0
        Private Const TREND_STRINGS As Byte = &H1
        Private Const TREND_EVENT_NOTIFICATION As Byte = &H2
        Private Const TREND_START_STOP_COND As Byte = &H3
        Private Const DIM_NUMBER_OF_DESCRIPTORS As Integer = 1
        ''' <summary>
        ''' Header layout: byte 0 is 1, byte 1 is the trend option, bytes 2-3 are a 2-byte size
        ''' field and byte 4 is the section count; byte 5 is left zero.
        ''' </summary>
        Private Const DIM_TREND_HEADER As Integer = 6
        Private Const DIM_TREND_AREA_ID As Integer = 1
        Private Const DIM_TREND_SECTION_OFFSET As Integer = 2
        ''' <summary>
        ''' Section descriptor layout: type code at byte 0, byte 1 zero, 2-byte offset at bytes 2-3.
        ''' </summary>
        Private Const DIM_TREND_DESCRIPTOR As Integer = 4
        Private Const DIM_TRENDED_VARS_HEADER As Integer = 2
        Private Const DIM_START_STOP_COND_HEADER As Integer = 2

#End Region

#Region " Constructors "

        ' *************************************************************************************
        ' *
        ' *   Constructor method
        ' *
        ' *   Modifications:
        ' *      
        ' *
        ' *************************************************************************************
        Public Sub New(ByVal compilingInfo As CompileDictionary, ByVal typeBuilder As TypeBuilderEx, _
                        ByVal trends As TrendsCollection, ByVal trendEvent As TrendEvent, _
                        ByVal services As Services.Services)

            MyBase.New(compilingInfo, typeBuilder, trends, trendEvent, services)

        End Sub

#End Region

#Region " Public Functions "

        ' ******************************************************************************************************
        ' *
        ' *   Trend Area Compilation Method
        ' *
        ' *   Modifications:
        ' *      
        ' *
        ' ******************************************************************************************************
        Public Overrides Function CompileTrends() As TrendsArea
            Dim baTrendHeader(DIM_TREND_HEADER - 1) As Byte
            Dim baOffsetTemp(1) As Byte
            Dim baSectionHeader(DIM_TREND_SECTION_OFFSET - 1) As Byte
            Dim baSectionArray(DIM_TREND_DESCRIPTOR - 1) As Byte
            Dim baSectionTable() As Byte
            Dim oSectionArray As CDBTrendsTable
            Dim iTotalSize As Integer
            Dim iSectionStartingOffset As Integer
            Dim iSectionOffsetCounter, iAccOffsetCounter As Integer

            'Create a trend area
            moTrendsArea = New TrendsArea(INTERMEDIATE_DB_TREND_AREA_ID, TREND_AREA_DESCRIPTION)

            'Create trend header table
            moHeaderTable = New CDBTrendsTable(baTrendHeader, -1, String.Empty, eCDBTrendTable.TrendHeader)
            ' The header table is added first, so it sits at the start of the area, ahead of the
            ' descriptor table.
            moTrendsArea.AddTable(moHeaderTable)

            ' Compile Sections
            moTrendedVarsInfo = pCompileTrendedVarsInfo()
            ' All three sections are always present, so the count is 3 and the descriptor table is
            ' 12 bytes.
            iSectionOffsetCounter += 1
            moTrendString = CompileTrendStrings()
            iSectionOffsetCounter += 1
            Dim oTrendEventSection As CDBTrendsTable = pCompileTrendEventNotification()
            iSectionOffsetCounter += 1

            'Set up section array
            baSectionTable = New Byte(4 * iSectionOffsetCounter - 1) {}
            oSectionArray = New CDBTrendsTable(baSectionTable, -1, String.Empty, eCDBTrendTable.TrendDescriptors)
            moTrendsArea.AddTable(oSectionArray)

            ' Total size of header table
            baTrendHeader(0) = 1
            baTrendHeader(1) = CalculateTrendOption()
            baOffsetTemp = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iTotalSize)))
            baOffsetTemp.CopyTo(baTrendHeader, 2)
            baTrendHeader(4) = CByte(iSectionOffsetCounter)

            'Calculating initial offset for Trend Variables Sections
            iSectionStartingOffset = DIM_TREND_HEADER + (4 * iSectionOffsetCounter)

            'Trend Variable Information Section
            baSectionArray(0) = TREND_VARIABLES_INFO
            ' The first section starts after the header and descriptors, at 6 + 4*3 = 18. With two
            ' trends the variables info is 2 + 8*2 = 18 bytes, so the strings section starts at
            ' 36.
            baSectionHeader = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iSectionStartingOffset)))
            baSectionHeader.CopyTo(baSectionArray, DIM_TREND_SECTION_OFFSET)
            baSectionArray.CopyTo(baSectionTable, iAccOffsetCounter)
            iAccOffsetCounter += DIM_TREND_DESCRIPTOR

            ' Incrementing offset for next section
            iSectionStartingOffset = iSectionStartingOffset + moTrendedVarsInfo.Area.Length
            moTrendsArea.AddTable(moTrendedVarsInfo)

            'Trend Strings Section
            baSectionArray(0) = TREND_STRINGS
            baSectionHeader = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iSectionStartingOffset)))
            baSectionHeader.CopyTo(baSectionArray, DIM_TREND_SECTION_OFFSET)
            baSectionArray.CopyTo(baSectionTable, iAccOffsetCounter)
            iAccOffsetCounter += DIM_TREND_DESCRIPTOR

            ' Incrementing offset for next section
            iSectionStartingOffset = iSectionStartingOffset + moTrendString.Area.Length
            moTrendsArea.AddTable(moTrendString) 'Adding 'offload to a CDBTrendable'

            'Trend Event Notification Section
            baSectionArray(0) = TREND_EVENT_NOTIFICATION
            baSectionHeader = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iSectionStartingOffset)))
            baSectionHeader.CopyTo(baSectionArray, DIM_TREND_SECTION_OFFSET)
            baSectionArray.CopyTo(baSectionTable, iAccOffsetCounter)
            iAccOffsetCounter += DIM_TREND_DESCRIPTOR

            ' Incrementing offset for next section
            iSectionStartingOffset = iSectionStartingOffset + oTrendEventSection.Area.Length
            moTrendsArea.AddTable(oTrendEventSection)

            ' Test Point (Display Supervisory Control Parameters on Trend Location Objects)
            moTrendEventParams = CompileTrendEventParameter()
            ' The event parameter table is added last and gets no descriptor entry, so only table
            ' order locates it.
            moTrendsArea.AddTable(moTrendEventParams)

            Return moTrendsArea
        End Function

#End Region

#Region " Private Functions "

        ' *************************************************************************************************
        ' *
        ' *   Builds the Trend Event Notification Section of the Trend Area
        ' *
        ' *   Modifications:
        ' *      
        ' *
        ' *************************************************************************************************
        Private Function pCompileTrendEventNotification() As CDBTrendsTable
            'Use baTreatmentDesc for trend locations since This method compiles TTrends only
            'Exportindex will be workless because a trend location should ever has a Trend Treatment.
            Dim baSectionArray(9) As Byte

            ' The section's bytes come entirely from the inherited CompileTreatmentsDescriptor.
            baSectionArray = CompileTreatmentsDescriptor()
            Return New CDBTrendsTable(baSectionArray, -1, String.Empty, eCDBTrendTable.TrendEventNotification)
        End Function

        ' *************************************************************************************************
        ' *
        ' *   Builds the Compiled Trend Variable Info section of the Trend Area
        ' *
        ' *   Modifications:
        ' *      
        ' *
        ' *************************************************************************************************
        Private Function pCompileTrendedVarsInfo() As CDBTrendsTable

            Dim baVarInforHeader() As Byte
            Dim baStreamLine() As Byte
            Dim iIndex As Integer = 2
            Dim iTrendStringLen As Integer = 0

            ' A 2-byte header plus 8 bytes per trend. Byte 0 holds the trend count (CByte throws
            ' above 255) and byte 1 stays zero.
            ReDim baStreamLine(DIM_TRENDED_VARS_HEADER + moTrends.Count * 8 - 1)
            baStreamLine(0) = CByte(moTrends.Count)

            If Not moPeriodicOffload Is Nothing Then
                ' When periodic offload is configured, the trend string's trimmed length plus one
                ' terminator byte goes to the descriptor builder; otherwise 0 is passed.
                iTrendStringLen = CType(moPeriodicOffload.EventParameters.GetItemByKey(PARAM_TREND_STRING), IItem).Value.ToString().TrimEnd.Length + 1
            End If

            baVarInforHeader = CompileTrendsDescriptor(iTrendStringLen)

            ' Each entry for each variable in the Trend Header Variable
            ' contains the logic's variable key and a constant variable.
            ' This array will be copied at the end of the Trend's Header Variable before returning it.
            For Each oTrend As Trend In moTrends
                ' Each trend's compiled reference, a hex string converted to bytes, is written in
                ' collection order at 2, 10, 18 and so on in the descriptor array.
                ExportManager.HexToByte(moCompilingInfo.GetReference(oTrend.Key)).CopyTo(baVarInforHeader, iIndex)
                iIndex += 8
            Next
            ' The descriptor array must fit in the stream from offset 2, which allows at most 8
            ' bytes per trend, or CopyTo throws ArgumentException.
            baVarInforHeader.CopyTo(baStreamLine, 2)

            Return New CDBTrendsTable(baStreamLine, -1, String.Empty, eCDBTrendTable.TrendVariablesInfo)
        End Function

        ' *************************************************************************************************
        ' *
        ' *   Builds the Trend Start/Stop Condition Section of the Trend Area
        ' *
        ' *   Modifications:
        ' *      
        ' *
        ' *************************************************************************************************
        Private Function pCompileTrendStartStopCond() As CDBTrendsTable
            Dim baSSCondHeader() As Byte
            Dim baSectionArray() As Byte
            Dim iIndex As Integer = 2

            ' Sized from miCondCount at 2 + 8 bytes per condition, with the count in byte 0 (CByte
            ' throws above 255).
            ReDim baSectionArray(DIM_START_STOP_COND_HEADER + miCondCount * 8 - 1)
            baSectionArray(0) = CByte(miCondCount)
            baSSCondHeader = CompileStartStopConditions()

            ' For each trend, the start condition reference is written before the stop condition
            ' one, Nothing conditions are skipped, and references sit 8 bytes apart from index 2.
            For Each oTrend As Trend In moTrends
                If Not oTrend.StartCondition Is Nothing Then
                    ExportManager.HexToByte(moCompilingInfo.GetReference(oTrend.StartCondition.LinkedItemKey)).CopyTo(baSSCondHeader, iIndex)
                    iIndex += 8
                End If
                If Not oTrend.StopCondition Is Nothing Then
                    ExportManager.HexToByte(moCompilingInfo.GetReference(oTrend.StopCondition.LinkedItemKey)).CopyTo(baSSCondHeader, iIndex)
                    iIndex += 8
                End If
            Next
            ' As in pCompileTrendedVarsInfo, the array from CompileStartStopConditions must fit in
            ' the section from offset 2, or CopyTo throws.
            baSSCondHeader.CopyTo(baSectionArray, 2)

            Return New CDBTrendsTable(baSectionArray, -1, String.Empty, eCDBTrendTable.TrendStartStopConditions)
        End Function

#End Region

    End Class

End Namespace
