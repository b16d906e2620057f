Imports JALBERIO.FX.Compilers
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Trends
Namespace JALBERIO.FX.Compilers
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Compile Trend Objects for all non stand alone devices
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Class DistributedDBTrendsCompiler
        Inherits TrendsCompiler

        '------------------------------------------------------------------------------------------------------------------------------
        'Private constants
        '------------------------------------------------------------------------------------------------------------------------------
        Private Const DISTRIBUTED_DB_TREND_AREA_ID As Short = &H33S
        Private Const TREND_AREA_DESCRIPTION As String = "Trend Table"
        Private Const DIM_OFFSET_TO_VARIABLE_AREA As Integer = 2
        Private Const DIM_TREND_HEADER As Integer = 20
        '------------------------------------------------------------------------------------------------------------------------------
        '-------------------------------------------------------------------------------
        Private miStringAreaOffset As Integer

        ' Constructor
        Public Sub New(ByVal compilingInfo As JALBERIO.Common.Items.CompileDictionary, ByVal typeBuilder As JALBERIO.FX.Types.TypeBuilderEx, ByVal trends As TrendsCollection, ByVal trendEvent As TrendEvent, ByVal iStringAreaOffset As Integer, ByVal services As FX.Devices.Services.Services)
            MyBase.New(compilingInfo, typeBuilder, trends, trendEvent, services)
            miStringAreaOffset = iStringAreaOffset
        End Sub

        ''' ----------------------------------------------------------------------------
        ''' <summary>
        ''' Compiles the complete trend area of a distributed device.
        ''' </summary>
        ''' <returns>
        ''' An instance of TrendsArea object with the information about the size 
        ''' and the structure of the trend area on a Distributed Device.
        ''' </returns>
        ''' ----------------------------------------------------------------------------
        Public Overrides Function CompileTrends() As TrendsArea
            ' Header layout: byte 0 is 1, byte 1 is the trend option, byte 2 is the trend count,
            ' byte 3 is the condition count, bytes 4 and 5 are the total size, bytes 6 to 17 are
            ' the treatments descriptor, and bytes 18 and 19 are the string area offset.
            Dim lsHeader() As Byte = New Byte(19) {}
            Dim lNoOfTrends() As Byte = {0, 0}
            Dim liTotalCDBSize As Integer
            Dim lTreatment() As Byte
            ' allocate the trend area 
            moTrendsArea = New TrendsArea(DISTRIBUTED_DB_TREND_AREA_ID, TREND_AREA_DESCRIPTION)

            ' Build the trend header table and add it to the trend area
            moHeaderTable = New CDBTrendsTable(lsHeader, CDBTable.VARIABLE_LENGTH, "", eCDBTrendTable.TrendHeader)
            ' The header is added while still all zero and filled in at the end, because bytes 4
            ' and 5 need the lengths of tables compiled after it.
            moTrendsArea.AddTable(moHeaderTable)

            ' Update Total CDB Size.
            liTotalCDBSize = DIM_TREND_HEADER

            ' Build the variables information table and add it to the trend area
            moTrendedVarsInfo = pCompileTrendedVarsInfo()
            moTrendsArea.AddTable(moTrendedVarsInfo)
            ' The total counts only the header, the variable info table and the start/stop table.
            ' For example, variable info of 18 bytes and conditions of 10 bytes give 20 + 18 + 10
            ' = 48.
            liTotalCDBSize = liTotalCDBSize + moTrendedVarsInfo.Area.Length

            ' Build the start/stop conditions table and add it to the trend area
            moTrendStartStopCond = pCompileTrendStartStopCond()
            moTrendsArea.AddTable(moTrendStartStopCond)
            liTotalCDBSize = liTotalCDBSize + moTrendStartStopCond.Area.Length
            'EventTrend Parameter
            moTrendEventParams = CompileTrendEventParameter()
            moTrendsArea.AddTable(moTrendEventParams)
            ' Build strings table and add it to the area
            moTrendString = CompileTrendStrings()
            moTrendsArea.AddTable(moTrendString)

            ' Update header information 
            lsHeader(0) = &H1S
            lsHeader(1) = CalculateTrendOption()
            ' CType to Byte throws OverflowException above 255 trends or conditions.
            lsHeader(2) = CType(moTrends.Count, Byte)
            lsHeader(3) = CType(miCondCount, Byte)
            lNoOfTrends = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(liTotalCDBSize)))
            lNoOfTrends.CopyTo(lsHeader, 4)

            ' Update Treatments
            lTreatment = CompileTreatmentsDescriptor()
            ' The descriptor must be at most 12 bytes to leave bytes 18 and 19 free, because
            ' anything placed there is overwritten just below. More than 14 bytes makes CopyTo
            ' throw.
            lTreatment.CopyTo(lsHeader, 6)

            ' miStringAreaOffset comes from the constructor and must be within 0 to 65535.
            lNoOfTrends = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(miStringAreaOffset)))
            lNoOfTrends.CopyTo(lsHeader, 18)
            ' For Distributed do not allow uploaded of buffers
            Return moTrendsArea
        End Function
        ''' ----------------------------------------------------------------------------------------------------------
        ''' <exclude />
        ''' <summary>
        ''' Build the variables info area of Distributed Device.
        ''' </summary>
        ''' <remarks>
        ''' VARIABLE INFO TABLE.
        '''     2 bytes for the total length of the trend variable info table.
        '''     Variable information data for each variable. (Total length is #oftrended vars*8 )
        ''' </remarks>
        ''' ----------------------------------------------------------------------------------------------------------
        Private Function pCompileTrendedVarsInfo() As CDBTrendsTable

            Dim lsVarInfoTable() As Byte
            Dim liStringLength, liVariableInfoOffset As Integer
            liVariableInfoOffset = 2
            ' Bring the buffer to collect string and their descriptors
            liStringLength = miStringAreaOffset
            If Not moPeriodicOffload Is Nothing Then
                ' When a periodic offload is configured, its trimmed string plus one byte is added
                ' to the string length passed on.
                liStringLength += CType(moPeriodicOffload.EventParameters.GetItemByKey(PARAM_TREND_STRING), JALBERIO.Common.Items.IItem).Value.ToString().TrimEnd().Length + 1
            End If

            ' The buffer must hold at least 2 + 8 bytes per trend, since references are copied
            ' into 8-byte slots after the first two bytes.
            lsVarInfoTable = CompileTrendsDescriptor(liStringLength)

            Dim trendItem As Trend
            For Each trendItem In moTrends
                ' Slots follow moTrends order at offsets 2, 10, 18 and so on. A reference that
                ' runs past the end of the buffer makes CopyTo throw.
                ExportManager.HexToByte(moCompilingInfo.GetReference(trendItem.Key)).CopyTo(lsVarInfoTable, liVariableInfoOffset)
                liVariableInfoOffset += 8
            Next

            pCompileTrendedVarsInfo = New CDBTrendsTable(lsVarInfoTable, CDBTable.VARIABLE_LENGTH, "", eCDBTrendTable.TrendVariablesInfo)
        End Function


        ''' ----------------------------------------------------------------------------------------------------------
        ''' <exclude />
        ''' <summary>
        ''' Build the start/stop condition Conditions table
        ''' </summary>
        ''' <remarks>
        ''' CONDITIONS TABLE
        '''     2 bytes for the total length of the condition table.
        '''     Defined variable references for every trended variable. (Total length is #oftrend starts/stops vars*8)
        ''' </remarks>
        ''' ----------------------------------------------------------------------------------------------------------
        Private Function pCompileTrendStartStopCond() As CDBTrendsTable

            Dim lsTrendCondTable() As Byte
            Dim liStartStopCondOffset As Integer = 2
            ' 2. Build the start/stop conditions table.
            ' Bring the buffer for conditions
            lsTrendCondTable = CompileStartStopConditions()
            Dim trendItem As Trend
            For Each trendItem In moTrends
                ' Build the start condition, if applicable 
                If Not trendItem.StartCondition Is Nothing Then
                    ExportManager.HexToByte(moCompilingInfo.GetReference(trendItem.StartCondition.LinkedItemKey)).CopyTo(lsTrendCondTable, liStartStopCondOffset)
                    liStartStopCondOffset += 8
                End If

                ' Build the stop condition, if applicable
                If Not trendItem.StopCondition Is Nothing Then
                    ExportManager.HexToByte(moCompilingInfo.GetReference(trendItem.StopCondition.LinkedItemKey)).CopyTo(lsTrendCondTable, liStartStopCondOffset)
                    liStartStopCondOffset += 8
                End If
            Next

            Return New CDBTrendsTable(lsTrendCondTable, CDBTable.VARIABLE_LENGTH, "", eCDBTrendTable.TrendStartStopConditions)
        End Function

    End Class
End Namespace
