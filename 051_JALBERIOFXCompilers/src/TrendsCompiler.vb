' Turns a trends collection, and the buffer-full and periodic-offload states of a trend event,
' into the byte sections of a CDB trends area. Final assembly is left to CompileTrends in a
' derived class. The constructor stores the inputs, each protected Compile method emits one
' section as a byte array or CDBTrendsTable, and CalculateTrendOption packs the option byte.
' CompileTrendsDescriptor counts start and stop conditions into miCondCount, and
' CompileStartStopConditions sizes its buffer from that count, so the descriptor has to be
' compiled first.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Trends
Imports JALBERIO.FX.Types
Imports JALBERIO.Common.Items


Namespace JALBERIO.FX.Compilers
    ''' <summary>
    ''' Derived classes supply CompileTrends; the protected table fields and moTrendsArea are never
    ''' assigned in this class.
    ''' </summary>
    Public MustInherit Class TrendsCompiler

#Region "Private Member Vars"

        'attributes for header table    
        Protected Const DIM_DB_VERSION As Integer = 1
        Protected Const DIM_TREND_OPTION As Integer = 1
        Protected Const DIM_OFFSET_BLOCK_DESC_STRING As Integer = 2
        Protected Const DIM_UNUSED_BYTE As Integer = 1
        Protected Const DIM_NUM_OF_TRENDED_VARS As Integer = 1

        'constants for attributes for trend variable information table
        Private Const DIM_SAMPLE_MODE As Integer = 1
        Private Const DIM_UNIT_OF_MEAUSURE_ID As Integer = 1
        Protected Const DIM_VAR_REFERENCE As Integer = 2
        Private Const DIM_START_COND_INDEX As Integer = 1
        Private Const DIM_STOP_COND_INDEX As Integer = 1
        Private Const DIM_OFFSET_TO_DESCR_STRING As Integer = 2
        Protected Const DIM_TRENDED_VARIABLES As Integer = 8

        ' Constant for Trend event notificaiton
        Protected Const DIM_TREND_EVENT_NOTIFICATION As Integer = 10

        'constants used for trend event parameter table
        Private Const DIM_TREATMENT_DESCRIPTORS As Integer = 6

        'constants used for start/stop condition table
        Protected Const DIM_NUM_OF_DEFINED_CONDS As Integer = 1
        Private Const DIM_TRIGGER_TYPE As Integer = 1
        Private Const DIM_VARIABLE_FACTOR As Integer = 1
        Private Const DIM_COND_REFERENCE As Integer = 2
        Private Const DIM_TRIGGER_VALUE As Integer = 4
        ''' <summary>
        ''' Size of one compiled condition record, the same eight bytes as BYTE_LENGTH, which the
        ''' section builders use as their record stride.
        ''' </summary>
        Protected Const DIM_TREND_CONDITION As Integer = 8

        'constant used for trend event state
        Private Const DIM_BUFFER_FULL_PERCENT As Integer = 1
        Private Const DIM_PERIODIC_OFFLOAD_TIME As Integer = 2
        Private Const DIM_ACQUISITON_PERIOD_TREND As Integer = 2

        Private Const DIM_TREND_EVENT_PARAM_HEADER As Integer = 4

        Protected Const DB_VERSION As Byte = 1

        ''' <summary>
        ''' Serves both as the bit count of the BitArrays and as the size of each trend-info and
        ''' condition record.
        ''' </summary>
        Private Const BYTE_LENGTH As Integer = 8

        ''' <summary>
        ''' Keys looked up with GetItemByKey in the EventParameters of the two trend event states.
        ''' </summary>
        Private Const PARAM_PERCENTAGE As String = "10"
        Private Const PARAM_END_MODE As String = "11"
        Private Const PARAM_OFFLOAD_PERIOD As String = "20"
        Protected Const PARAM_TREND_STRING As String = "21"


        'CDB tables
        Protected moTrendsArea As TrendsArea
        Protected moHeaderTable As CDBTrendsTable
        Protected moTrendedVarsInfo As CDBTrendsTable
        Protected moTrendString As CDBTrendsTable
        Protected moTrendStartStopCond As CDBTrendsTable
        Protected moTrendEventParams As CDBTrendsTable

        Protected moCompilingInfo As CompileDictionary
        Protected moTrends As TrendsCollection
        Protected moPeriodicOffload As JALBERIO.FX.Events.TrendEventState
        Private moTypeBuilder As TypeBuilderEx
        Private moNotificationPriorities() As JALBERIO.FX.Events.NotificationPriority
        Private moServices As JALBERIO.FX.Devices.Services.Services
        Private moBufferFull As JALBERIO.FX.Events.TrendEventState


        ''' <summary>
        ''' Running count of compiled conditions, advanced by CompileTrendsDescriptor and read by
        ''' CompileStartStopConditions; nothing in this class resets it.
        ''' </summary>
        Protected miCondCount As Integer

#End Region

#Region "Constructors"
        Public Sub New(ByVal compilingInfo As CompileDictionary, _
                       ByVal typeBuilder As TypeBuilderEx, _
                       ByVal trends As JALBERIO.FX.Trends.TrendsCollection, _
                       ByVal trendEvent As JALBERIO.FX.Events.TrendEvent, _
                       ByVal services As JALBERIO.FX.Devices.Services.Services)
            moCompilingInfo = compilingInfo
            moTypeBuilder = typeBuilder
            moTrends = trends
            moNotificationPriorities = trendEvent.NotificationPriorities
            moServices = services

            ' Only the first two states are kept, by position: index 0 is the buffer-full state
            ' and index 1 the periodic-offload state. With fewer states the matching field stays
            ' Nothing, and any further states are ignored.
            For index As Integer = 0 To trendEvent.States.Count - 1
                If index = 0 Then
                    moBufferFull = trendEvent.States(index)
                ElseIf index = 1 Then
                    moPeriodicOffload = trendEvent.States(index)
                End If
            Next
        End Sub

#End Region

#Region "Protected Methods"

        'this method compiles the trend event notification: the buffer-full and periodic-offload
        'treatment masks (bit ServiceType - 1 for each treatment), two zero bytes, then one
        'priority byte per service type (type in the low nibble, priority in the high nibble).
        Protected Function CompileTreatmentsDescriptor() As Byte()
            Dim bytTreatments(DIM_TREND_EVENT_NOTIFICATION - 1) As Byte
            Dim bits As New BitArray(BYTE_LENGTH, False)

            If Not moBufferFull Is Nothing AndAlso Not moBufferFull.Treatments Is Nothing Then
                For i As Integer = 0 To moBufferFull.Treatments.Count - 1
                    ' ServiceType 1 maps to bit 0, so a service type outside 1 to 8 falls outside
                    ' the eight-bit array.
                    bits(CInt(moBufferFull.Treatments(i).ServiceType) - 1) = True
                Next
            End If
            bytTreatments(0) = ExportManager.BitsToByte(bits)

            bits.SetAll(False)
            If Not moPeriodicOffload Is Nothing AndAlso Not moPeriodicOffload.Treatments Is Nothing Then
                For i As Integer = 0 To moPeriodicOffload.Treatments.Count - 1
                    bits(CInt(moPeriodicOffload.Treatments(i).ServiceType) - 1) = True
                Next
            End If
            bytTreatments(1) = ExportManager.BitsToByte(bits)

            ' Explicit priorities win; the services' default priorities serve only without them.
            If Not moNotificationPriorities Is Nothing Then
                For Each priority As JALBERIO.FX.Events.NotificationPriority In moNotificationPriorities
                    ' Byte 4 belongs to service type 1, so the ten-byte array has room for types 1
                    ' to 6; for example, type 2 with priority 3 writes 2 Or &H30 = &H32 into byte
                    ' 5.
                    bytTreatments(4 + CInt(priority.ServiceType) - 1) = CByte(CInt(priority.ServiceType) Or (priority.Priority << 4))
                Next
            ElseIf Not moServices Is Nothing Then
                For Each service As JALBERIO.FX.Devices.Services.Service In moServices
                    ' Unknown services are skipped so that no slot is written for them.
                    If service.Type <> JALBERIO.Common.Services.eServiceType.Unknown Then
                        bytTreatments(4 + CInt(service.Type) - 1) = CByte(CInt(service.Type) Or (service.DefaultPriority << 4))
                    End If
                Next
            End If

            Return bytTreatments
        End Function

        'Specific methods to compile the CDB Tables
        'this method compiles the start and stop condition info.
        Protected Function CompileStartStopConditions() As Byte()
            Dim trend As Trend
            Dim bytCondition() As Byte
            ' With miCondCount at zero this is an empty array, and an empty section is returned.
            Dim bytTrendStartStopSection(0 To (miCondCount * BYTE_LENGTH) - 1) As Byte
            Dim iArrayBytePosition As Integer

            bytCondition = New Byte(0 To 7) {}


            ' Conditions are written in the same order in which CompileTrendsDescriptor numbered
            ' them, start before stop within each trend, so condition index n lands at byte n * 8.
            For Each trend In moTrends

                If Not trend.StartCondition Is Nothing Then
                    bytCondition = pCompileCondition(trend.StartCondition)

                    bytCondition.CopyTo(bytTrendStartStopSection, iArrayBytePosition)
                    iArrayBytePosition += BYTE_LENGTH
                End If

                If Not trend.StopCondition Is Nothing Then
                    bytCondition = pCompileCondition(trend.StopCondition)

                    bytCondition.CopyTo(bytTrendStartStopSection, iArrayBytePosition)
                    iArrayBytePosition += BYTE_LENGTH
                End If

            Next
            Return bytTrendStartStopSection

        End Function

        'this method compiles the trend data section
        Protected Function CompileTrendsDescriptor(ByVal startOffset As Integer) As Byte()
            ' Each trend gets one 8-byte record: byte 0 is the sample mode (1 on change, 2
            ' periodic), byte 1 the unit conversion ID, bytes 2 and 3 stay zero, bytes 4 and 5
            ' hold the start and stop condition indexes (&HFF when absent), and bytes 6 and 7 hold
            ' the name offset.
            Dim trend As Trend
            Dim bytTrendInfo(0 To 7) As Byte
            Dim bytUnitOfMeasurement(0 To 1) As Byte
            Dim bytOffSet() As Byte
            Dim bytTrendVarInfoSection(0 To (moTrends.Count * BYTE_LENGTH) - 1) As Byte
            Dim iArrayBytePosition As Integer


            bytOffSet = New Byte(0 To 1) {}

            For Each trend In moTrends

                If trend.Mode = eTrendMode.On_Change Then
                    bytTrendInfo(0) = 1
                ElseIf trend.Mode = eTrendMode.Periodic_Sample Then
                    bytTrendInfo(0) = 2
                End If

                bytTrendInfo(1) = trend.UnitConversionID

                bytTrendInfo(4) = &HFF
                ' Indexes come from miCondCount in order of appearance; a first trend with both
                ' conditions gets 0 and 1, and a second with only a stop condition gets &HFF and
                ' 2, leaving miCondCount at 3.
                If Not trend.StartCondition Is Nothing Then
                    bytTrendInfo(4) = miCondCount
                    miCondCount += 1
                End If

                bytTrendInfo(5) = &HFF
                If Not trend.StopCondition Is Nothing Then
                    bytTrendInfo(5) = miCondCount
                    miCondCount += 1
                End If


                ' Convert.ToUInt16 throws OverflowException once the offset passes 65535.
                bytOffSet = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(startOffset)))
                bytOffSet.CopyTo(bytTrendInfo, 6)

                bytTrendInfo.CopyTo(bytTrendVarInfoSection, iArrayBytePosition)

                ' Advancing by name length plus one follows the layout CompileTrendStrings writes.
                ' Those offsets hit the trend names only if startOffset already accounts for the
                ' offload string that CompileTrendStrings places ahead of them.
                startOffset += trend.DisplayName.Length + 1
                iArrayBytePosition += BYTE_LENGTH

            Next

            'Method's Result
            Return bytTrendVarInfoSection

        End Function

        'this method builds trend events params table.
        Protected Function CompileTrendEventParameter() As CDBTrendsTable
            Dim bytTrendEventParams() As Byte
            Dim bytEndPeriodicOffload() As Byte
            Dim bytACQPeriod() As Byte

            bytEndPeriodicOffload = New Byte(0 To 1) {}
            bytACQPeriod = New Byte(0 To 1) {}

            ' Four header bytes plus two bytes per trend; three trends give 10 bytes, with the
            ' acquisition periods at bytes 4, 6 and 8.
            bytTrendEventParams = New Byte(0 To DIM_TREND_EVENT_PARAM_HEADER + (moTrends.Count * DIM_ACQUISITON_PERIOD_TREND) - 1) {}

            ' Byte 0 takes the buffer-full percentage through an implicit Single-to-Byte
            ' conversion, and byte 1 stays zero. moBufferFull is dereferenced without a check, so
            ' this needs the trend event's first state.
            bytTrendEventParams(0) = CType(moBufferFull.EventParameters.GetItemByKey(PARAM_PERCENTAGE), IItem).Value.ToSingle

            If Not moPeriodicOffload Is Nothing Then
                ' Bytes 2 and 3 hold the offload period and stay zero when there is no
                ' periodic-offload state; values beyond the UInt16 range throw on conversion.
                Dim iEndPeriodicOffload As Int32 = Convert.ToInt32(CType(moPeriodicOffload.EventParameters.GetItemByKey(PARAM_OFFLOAD_PERIOD), IItem).Value.ToSingle)
                bytEndPeriodicOffload = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(iEndPeriodicOffload)))
                bytEndPeriodicOffload.CopyTo(bytTrendEventParams, 2)
            End If

            Dim iIndex As Int32 = DIM_TREND_EVENT_PARAM_HEADER
            For Each objTrend As Trend In moTrends
                ' Each sample period passes through UInt16 conversion, so a negative or too-large
                ' period throws OverflowException.
                bytACQPeriod = ExportManager.SwapBytes(BitConverter.GetBytes(Convert.ToUInt16(objTrend.SamplePeriod)))
                bytACQPeriod.CopyTo(bytTrendEventParams, iIndex)
                iIndex += 2
            Next

            'Method's Result
            Return New CDBTrendsTable(bytTrendEventParams, &HFFFFS, "", eCDBTrendTable.TrendEventParameter)

        End Function

        'this method builds trend strings table.
        Protected Function CompileTrendStrings() As CDBTrendsTable
            Dim strName As String
            Dim arrOutput() As Byte
            Dim objTrend As Trend
            Dim arrNameBytes() As Byte
            Dim iPosition As Int32
            ' Starting at -1 makes the running total an upper bound: after a two-character offload
            ' string it is 2, giving a three-byte array, one byte per character plus one extra.
            Dim iLengthString As Int32 = -1

            ' The offload string, when present, comes first; each trend display name follows, each
            ' starting right after the previous string's extra byte.
            If Not moPeriodicOffload Is Nothing Then
                strName = CType(moPeriodicOffload.EventParameters.GetItemByKey(PARAM_TREND_STRING), IItem).Value.ToString
                arrNameBytes = ExportManager.StringToByte(strName)
                iLengthString += strName.Length + 1
                ReDim Preserve arrOutput(0 To iLengthString)
                arrNameBytes.CopyTo(arrOutput, iPosition)
                iPosition += strName.Length + 1
            End If

            For Each objTrend In moTrends
                strName = objTrend.DisplayName
                arrNameBytes = ExportManager.StringToByte(strName)
                iLengthString += strName.Length + 1
                ReDim Preserve arrOutput(0 To iLengthString)
                arrNameBytes.CopyTo(arrOutput, iPosition)
                iPosition += strName.Length + 1
            Next

            'Method's Result
            Return New CDBTrendsTable(arrOutput, &HFFFFS, "", eCDBTrendTable.TrendStringSection)

        End Function

#End Region

#Region "Private Methods"

        'this method builds the bitmap value for trend option
        Protected Function CalculateTrendOption() As Byte
            Dim bitTrendOptField As New BitArray(8, False)
            Dim shtEndMode As Short

            If Not moPeriodicOffload Is Nothing Then
                ' Bit 7 mirrors whether periodic offload is enabled; bit 0 marks non-broadcast and
                ' bit 1 broadcast offload. Without an offload state all three stay clear.
                bitTrendOptField(7) = moPeriodicOffload.IsEnabled
                If moPeriodicOffload.IsBroadcast = False Then
                    bitTrendOptField(0) = True
                Else
                    bitTrendOptField(1) = True
                End If
            End If

            'fill bits 5 and 4 which has  information about the end mode option.
            shtEndMode = CShort(CType(moBufferFull.EventParameters.GetItemByKey(PARAM_END_MODE), IItem).Value.ToSingle)

            Select Case shtEndMode
                Case 1
                    'Stop and broadcast as them become available
                    bitTrendOptField(4) = True
                Case 2
                    'Wraparound
                    bitTrendOptField(5) = True
            End Select

            ' Bits 2 and 3 play the same non-broadcast and broadcast role for the buffer-full
            ' state, so exactly one of them is always set.
            If moBufferFull.IsBroadcast = False Then
                bitTrendOptField(2) = True
            Else
                bitTrendOptField(3) = True
            End If

            Return ExportManager.BitsToByte(bitTrendOptField)

        End Function

        'compile a single condition for trend extension
        Private Function pCompileCondition(ByVal condition As TriggerCondition) As Byte()
            ' The eight-byte record holds the option field in byte 0, the type factor in byte 1,
            ' zeros in bytes 2 and 3, and the trigger value in bytes 4 to 7.
            Dim bytCondition() As Byte
            Dim bitOptionField As New BitArray(8, False)
            Dim bytValue() As Byte
            Dim bytReference() As Byte
            Dim bytVarInfo() As Byte
            Dim propType As JALBERIO.Common.Types.Type
            Dim iIndex As Integer

            'Compile in detailed model
            bytCondition = New Byte(0 To DIM_TREND_CONDITION - 1) {}

            bytValue = New Byte(0 To 3) {}
            bytReference = New Byte(0 To 1) {}
            bytVarInfo = New Byte(0 To 1) {}

            ' The linked item's type, built through the type builder, decides the size bit and the
            ' factor written into byte 1.
            propType = moTypeBuilder.Build(moCompilingInfo.GetItemType(condition.LinkedItemKey))

            'Initialize the array of byte with ff
            For iIndex = 0 To bytValue.GetUpperBound(0)
                bytValue.SetValue(Convert.ToByte(255), iIndex)
            Next

            'build the optionfield
            Select Case propType.Length
                Case 4
                    bitOptionField(7) = True

                    MsgBox("Start/Stop condition with 4 byte variable not manage")
                Case 2
                    bitOptionField(6) = True
                    MsgBox("Start/Stop condition with 2 byte variable not manage")
                Case 1
                    bitOptionField(5) = True
                    bytValue(0) = Convert.ToByte(condition.ValueAsByte)
            End Select


            ' Bits 0 and 1 encode the trigger: Equal sets bit 0, Different sets bit 1, and
            ' DifferentTrue sets both; any other type sets neither.
            Select Case condition.TriggerConditionType
                Case eTriggerConditionType.DifferentTrue
                    bitOptionField(1) = True
                    bitOptionField(0) = True

                Case eTriggerConditionType.Different
                    bitOptionField(1) = True

                Case eTriggerConditionType.Equal
                    bitOptionField(0) = True
            End Select

            bytCondition(0) = ExportManager.BitsToByte(bitOptionField)
            bytCondition(1) = propType.TypeInfo.Factor

            bytValue.CopyTo(bytCondition, 4)

            'Method's Result
            Return bytCondition

        End Function
#End Region

#Region "Public Methods"
        ''' <summary>
        ''' Derived classes assemble the complete TrendsArea from the sections built above.
        ''' </summary>
        Public MustOverride Function CompileTrends() As TrendsArea
#End Region

    End Class
End Namespace
