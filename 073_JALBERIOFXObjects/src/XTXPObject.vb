' Models an XT/XP expansion object as a NativeObject that owns a collection of XPModule items and
' derives I/O totals and block sizes from them. A configuration table element, chosen by row and
' column index, supplies the module names, the per-module I/O counts, the counter count and the
' XTIOMAP, XTIOTYP and XTIOMOD strings. pCreateModules builds new modules from that element, while
' CreateModules adopts a collection supplied by the caller. Both then sum the AI, AO, DI and DO
' counts across modules before calling pCalculateCDBLength, so the totals must be final before the
' length is computed. The private builders pack per-point attributes into configuration bytes, and
' GetObjectOutputsOffset derives an offset from the same totals.
Option Explicit On
Option Strict On

Imports JALBERIO.FX.Types
Imports JALBERIO.Common.Items

Namespace JALBERIO.FX.Objects
    ''' <summary>
    ''' this class defines the XT/XP175 object
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Class XTXPObject
        Inherits NativeObject

#Region " Enum & Const "

        ''' <summary>
        ''' Appended as a folder segment of msPath by both parameterized constructors.
        ''' </summary>
        Const SW_ID_OBJ_XT_XP As String = "O_XT9100_id"

        ''' <summary>
        ''' Fixed part added to the variable-size sum in pCalculateCDBLength to give CDBLength.
        ''' </summary>
        Const XTXP_CDB_FIXED_DIM As Short = 25
        Const XTXP_DDB_FIXED_DIM As Short = 6
        ''' <summary>
        ''' Fixed term added to the total in pCalculateDDBLength.
        ''' </summary>
        Const XTXP_SHDB_FIXED_DIM As Short = 26

        ' Control Data block
        ' Offsets for DO's' configuration
        ''' <summary>
        ''' 2 bytes for each XT/XP
        ''' </summary>
        ''' <remarks></remarks>
        Private Const DIM_CDB_XTXP_CDB_SIZE As Integer = 2

#If 0 Then
+-----------------------------------------------+
|                 DO's config                   |
| D7 D6 D5 D4 D3 D2 D1 D0 | D7 D6 D5 D4 D3 D2 D1 D0 |  --> 16 DO's
+-----------------------------------------------+
#End If

        ' Device Data block formats
        ' Offsets for counters
        ''' <summary>
        ''' XT/XP has 1 byte for num of counters
        ''' </summary>
        ''' <remarks></remarks>
        Private Const DIM_CDB_XTXP_NUM_POINTS As Integer = 1

        ' Not used bytes
        ''' <summary>
        ''' Spare dimension
        ''' </summary>
        ''' <remarks></remarks>
        Private Const DIM_CDB_XTXP_SPARE As Integer = 4

        Private Const DIM_CDB_XTXP_DDB_SIZE As Integer = 2

        ' Header size
        ''' <summary>
        ''' XT/XP has 7 bytes of header
        ''' </summary>
        ''' <remarks></remarks>
        Private Const DIM_CDB_XTXP_HEADER As Integer = 7

#End Region

#Region " Class Variables "

#Region "Private member variables"
        ''' <summary>
        ''' Built as path, a backslash, the software id and a closing backslash, so it always ends
        ''' with a separator. It is passed to every XPModule that pCreateModules builds.
        ''' </summary>
        Protected msPath As String
        Private msXTIOMAP As String
        Private msXTIOTYP As String
        Private msXTIOMOD As String
        Private mbtNumMods As Byte
        Private mbtNumCnts As Byte
        ''' <summary>
        ''' Stored as a Byte, so pCalculateCDBLength throws an OverflowException if the computed
        ''' length exceeds 255.
        ''' </summary>
        Private mshCDBLen As Byte
        ''' <summary>
        ''' The four totals start at zero. pCreateModules adds to them without resetting them, while
        ''' CreateModules zeroes them first.
        ''' </summary>
        Private mbtNumAIs As Byte = 0S
        Private mbtNumAOs As Byte = 0S
        Private mbtNumDIs As Byte = 0S
        Private mbtNumDOs As Byte = 0S
        Private moModules As XPModules
        ''' <summary>
        ''' Excluded from serialization, so after deserialization this field is Nothing until a
        ''' builder is set again.
        ''' </summary>
        <NonSerialized()>
        Private moTypeBuilder As TypeBuilderEx
        ''' <summary>
        ''' Created with each instance and queried by both module-creation paths through
        ''' LoadTabElement.
        ''' </summary>
        Private moConfigTab As New XTXPConfigurationTable
        Private moConfigurationElement As XTXPConfigTabElement
        Private maAttributes As New Attributes
        Private mshInputDbPos As Short = 0
        Private mshOutputDbPos As Short = 0
        ''' <summary>
        ''' Running point index. Each new module receives the current value, which then advances by
        ''' that module's total point count. For example, a first module with 2 AIs and 4 DIs starts
        ''' at 0 and the next one starts at 6.
        ''' </summary>
        Private msIndex As Integer = 0
        ''' <summary>
        ''' Holds one less than the constructor argument, so passing 3 stores 2, and NumOfInstance
        ''' returns that stored value.
        ''' </summary>
        Private miNumInstance As Integer
#End Region

#End Region

#Region " Constructors & Destructors "

        ''' <summary>
        ''' Leaves every field at its default, so moModules is Nothing until ExpModules is assigned
        ''' or CreateModules is called.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Creates an empty module collection and loads no configuration, so the totals and
        ''' CDBLength stay zero and moTypeBuilder stays Nothing until CreateModules is called.
        ''' </summary>
        Public Sub New(ByVal path As String, ByVal name As String, ByVal description As String, ByVal icon As System.Drawing.Icon, ByVal swID As String, ByVal category As String, ByVal fwSize As JALBERIO.FX.Common.FwDimension, ByVal fwID As Short, ByVal numOfInstance As Integer)

            MyBase.New(name, description, icon, swID, category, fwSize, fwID)
            Me.msPath = path & "\" & SW_ID_OBJ_XT_XP & "\"
            Me.moModules = New XPModules
            Me.miNumInstance = numOfInstance - 1

        End Sub

        ''' <summary>
        ''' The type builder is stored before pCreateModules runs because each new XPModule receives
        ''' it. Reversing these steps would hand every module Nothing.
        ''' </summary>
        Public Sub New(ByVal path As String, ByVal name As String, ByVal description As String, ByVal icon As System.Drawing.Icon, ByVal swID As String, ByVal category As String, ByVal fwSize As JALBERIO.FX.Common.FwDimension, ByVal fwID As Short, ByVal rowIndex As Byte, ByVal colIndex As Byte, ByVal TB As TypeBuilderEx, ByVal numOfInstance As Integer)

            MyBase.New(name, description, icon, swID, category, fwSize, fwID)
            Me.msPath = path & "\" & SW_ID_OBJ_XT_XP & "\"
            Me.moTypeBuilder = TB
            Me.miNumInstance = numOfInstance - 1
            Me.pCreateModules(rowIndex, colIndex)

        End Sub

#End Region

#Region " Public properties "

        ''' <summary>
        ''' The setter replaces the collection without recomputing the totals or CDBLength.
        ''' CreateModules keeps them consistent.
        ''' </summary>
        Public Property ExpModules() As XPModules
            Get
                Return Me.moModules
            End Get
            Set(ByVal Value As XPModules)
                Me.moModules = Value
            End Set
        End Property

        Public ReadOnly Property NumOfInstance() As Integer
            Get
                Return Me.miNumInstance
            End Get
        End Property

        Public ReadOnly Property XTIOMAP() As String
            Get
                Return Me.msXTIOMAP
            End Get
        End Property

        Public ReadOnly Property XTIOTYP() As String
            Get
                Return Me.msXTIOTYP
            End Get
        End Property

        Public ReadOnly Property XTIOMOD() As String
            Get
                Return Me.msXTIOMOD
            End Get
        End Property

        Public ReadOnly Property NumberOfModules() As Byte
            Get
                Return Me.mbtNumMods
            End Get
        End Property

        Public ReadOnly Property NumberOfCounters() As Byte
            Get
                Return Me.mbtNumCnts
            End Get
        End Property

        ''' <summary>
        ''' Set only when the configuration element reports at least one module, and otherwise left
        ''' at its previous value.
        ''' </summary>
        Public ReadOnly Property CDBLength() As Byte
            Get
                Return Me.mshCDBLen
            End Get
        End Property

        Public ReadOnly Property [NumDIs]() As Byte
            Get
                Return Me.mbtNumDIs
            End Get
        End Property

        Public ReadOnly Property [NumDOs]() As Byte
            Get
                Return Me.mbtNumDOs
            End Get
        End Property

        Public ReadOnly Property [NumAIs]() As Byte
            Get
                Return Me.mbtNumAIs
            End Get
        End Property

        Public ReadOnly Property [NumAOs]() As Byte
            Get
                Return Me.mbtNumAOs
            End Get
        End Property
#End Region

        Public Property Attributes() As Attributes
            Get
                Return Me.maAttributes
            End Get
            Set(ByVal Value As Attributes)
                Me.maAttributes = Value
            End Set
        End Property

#Region " Private methods "

        ''' <summary>
        ''' Loads the table element for the given cell and copies its strings and counts. It then
        ''' builds one XPModule per entry in Names, sums the point counts and finally sizes the CDB.
        ''' </summary>
        Private Sub pCreateModules(ByVal rowIndex As Byte, ByVal colIndex As Byte)

            Dim oModule As XPModule
            Dim sName As String
            Dim bIO As Byte
            Dim bNumAOs, bNumDIs, bNumDOs As Byte
            Dim oMod As XPModule
            Dim i As Integer
            Me.moConfigurationElement = Me.moConfigTab.LoadTabElement(rowIndex, colIndex)
            Me.msXTIOMAP = Me.moConfigurationElement.XTIOMAP
            Me.msXTIOTYP = Me.moConfigurationElement.XTIOTYP
            Me.msXTIOMOD = Me.moConfigurationElement.XTIOMOD
            Me.mbtNumMods = Me.moConfigurationElement.NumberOfModules
            Me.mbtNumCnts = Me.moConfigurationElement.NumberOfCounters
            Me.moModules = New XPModules
            ' With zero modules in the table, nothing is built and the totals and CDB length are
            ' left untouched.
            If Me.mbtNumMods > 0 Then
                ' The loop runs over Names, not NumberOfModules. IOs(i) holds each module's AI,
                ' AO, DI and DO counts.
                For i = 0 To Me.moConfigurationElement.Names.Length - 1
                    sName = Me.moConfigurationElement.Names(i)
                    ' bIO carries the AI count. All four counts come from the element's per-type
                    ' arrays, indexed by the module's IOs entry.
                    bIO = Me.moConfigurationElement.NumAIs(Me.moConfigurationElement.IOs(i))
                    bNumAOs = Me.moConfigurationElement.NumAOs(Me.moConfigurationElement.IOs(i))
                    bNumDIs = Me.moConfigurationElement.NumDIs(Me.moConfigurationElement.IOs(i))
                    bNumDOs = Me.moConfigurationElement.NumDOs(Me.moConfigurationElement.IOs(i))
                    oModule = New XPModule(sName, Me.msPath, bIO, bNumAOs, bNumDIs, bNumDOs, Me.moTypeBuilder, Me.msIndex)
                    ' Advances by the counts the module actually reports, which keeps the index
                    ' ranges of consecutive modules from overlapping.
                    Me.msIndex = Me.msIndex + oModule.NumAIs + oModule.NumAOs + oModule.NumDIs + oModule.NumDOs
                    Me.moModules.Add(oModule)
                Next
                ' Totals are summed in a separate pass over the finished collection. CByte throws
                ' if any running total passes 255.
                For Each oMod In Me.moModules
                    Me.mbtNumAIs = CByte(Me.mbtNumAIs + oMod.NumAIs)
                    Me.mbtNumAOs = CByte(Me.mbtNumAOs + oMod.NumAOs)
                    Me.mbtNumDIs = CByte(Me.mbtNumDIs + oMod.NumDIs)
                    Me.mbtNumDOs = CByte(Me.mbtNumDOs + oMod.NumDOs)
                Next
                ' Must run after the totals are summed, because the length is derived from them.
                Me.pCalculateCDBLength()
            End If
        End Sub

        ''' <summary>
        ''' Re-derives the object's state from a table cell while adopting an existing module
        ''' collection instead of building new modules. Totals are reset first, so repeated calls do
        ''' not accumulate. msIndex is not touched.
        ''' </summary>
        Friend Sub CreateModules(ByVal rowIndex As Byte, ByVal colIndex As Byte, ByVal oModules As XPModules)

            Dim oMod As XPModule
            Me.mbtNumAIs = 0S
            Me.mbtNumAOs = 0S
            Me.mbtNumDIs = 0S
            Me.mbtNumDOs = 0S
            Me.moConfigurationElement = Me.moConfigTab.LoadTabElement(rowIndex, colIndex)
            Me.msXTIOMAP = Me.moConfigurationElement.XTIOMAP
            Me.msXTIOTYP = Me.moConfigurationElement.XTIOTYP
            Me.msXTIOMOD = Me.moConfigurationElement.XTIOMOD
            Me.mbtNumMods = Me.moConfigurationElement.NumberOfModules
            Me.mbtNumCnts = Me.moConfigurationElement.NumberOfCounters
            Me.moModules = oModules
            ' The table's module count, not the size of oModules, decides whether the totals are
            ' summed. If the table reports zero, the totals stay at zero and the CDB length is not
            ' recomputed.
            If Me.mbtNumMods > 0 Then

                For Each oMod In oModules
                    Me.mbtNumAIs = CByte(Me.mbtNumAIs + oMod.NumAIs)
                    Me.mbtNumAOs = CByte(Me.mbtNumAOs + oMod.NumAOs)
                    Me.mbtNumDIs = CByte(Me.mbtNumDIs + oMod.NumDIs)
                    Me.mbtNumDOs = CByte(Me.mbtNumDOs + oMod.NumDOs)
                Next
                Me.pCalculateCDBLength()
            End If

        End Sub
#End Region

#Region "Public Methods"

        ''' <summary>
        ''' The result is twice the sum of the DI, AI and counter totals, plus one extra unit when
        ''' any AI exists, plus 6. For example, 2 AIs, 4 DIs and 1 counter give 1 + 7 = 8, so the
        ''' result is 22. With no AIs, 8 DIs and no counters, the result is also 22.
        ''' </summary>
        Public Function GetObjectOutputsOffset() As Short

            Dim shOffset As Short

            If Me.mbtNumAIs > 0 Then
                shOffset = 1
            Else
                shOffset = 0
            End If

            ' CByte throws an OverflowException if the three totals together exceed 255.
            shOffset = shOffset + CByte(Me.mbtNumDIs + Me.mbtNumAIs + Me.mbtNumCnts)
            'compute the offset
            '       2 bytes of DO + n bytes of header

            Return CShort(2 * shOffset + 6)

        End Function

        ''' <summary>
        ''' Packs one analog input into 14 bytes. Byte 0 holds the sensor type and byte 1 holds the
        ''' flag bits and unit. Six values follow at two bytes each: High_Range, Low_Range,
        ''' High_Alarm_Limit, Low_Alarm_Limit, Diff_Alarm_Limit and Filter_Constant. This 14-byte
        ''' size matches the per-AI term in pCalculateCDBLength.
        ''' </summary>
        Private Function pBuild_AIConfig(ByVal AIpoint As XPInputPoint) As Byte()

            Dim pAIConfigData As Byte()
            Dim result(0 To 14 - 1) As Byte
            Dim j As Byte = 0
            Dim prescaler As StandardAttribute
            Dim convFloat As Single

            ' A two-byte scratch buffer. It is reused for zero values and replaced by the
            ' converter's array for nonzero ones.
            pAIConfigData = New Byte(1) {}

            '---
            prescaler = AIpoint.PointAttributes.Item("SensorType")
            result(j) = CByte(prescaler.Value.ToSingle)
            j = CByte(j + 1)
            '---
            result(j) = 0S
            prescaler = AIpoint.PointAttributes.Item("Suppression")
            ' Bit 7 holds Suppression, bit 6 Range, bit 5 Alarm and bit 4 Square_root.
            ' Unit_of_measure is ORed in unshifted, so it must fit in the low four bits to avoid
            ' overlapping the flags. Each shift is done on a Byte, so bits shifted past bit 7 are
            ' dropped.
            result(j) = result(j) Or CByte(prescaler.Value.ToSingle) << 7
            prescaler = AIpoint.PointAttributes.Item("Range")
            result(j) = result(j) Or CByte(prescaler.Value.ToSingle) << 6
            prescaler = AIpoint.PointAttributes.Item("Alarm")
            result(j) = result(j) Or CByte(prescaler.Value.ToSingle) << 5
            prescaler = AIpoint.PointAttributes.Item("Square_root")
            result(j) = result(j) Or CByte(prescaler.Value.ToSingle) << 4
            prescaler = AIpoint.PointAttributes.Item("Unit_of_measure")
            result(j) = result(j) Or CByte(prescaler.Value.ToSingle)
            j = CByte(j + 1)
            '---
            '2 bytes
            prescaler = AIpoint.PointAttributes.Item("High_Range")
            ' A zero value is written as two zero bytes without calling the converter.
            If prescaler.Value.ToSingle = 0 Then
                pAIConfigData(0) = 0S
                pAIConfigData(1) = 0S
            Else
                pAIConfigData = Converter.ToShortFloat(prescaler.Value.ToSingle)
            End If
            ' The converter's two bytes are written in swapped order, with index 1 first and index
            ' 0 second. The same pattern repeats for every value below.
            result(j) = pAIConfigData(1)
            result(j + 1) = pAIConfigData(0)
            j = CByte(j + 2)
            prescaler = AIpoint.PointAttributes.Item("Low_Range")
            If prescaler.Value.ToSingle = 0 Then
                pAIConfigData(0) = 0S
                pAIConfigData(1) = 0S
            Else
                pAIConfigData = Converter.ToShortFloat(prescaler.Value.ToSingle)
            End If
            result(j) = pAIConfigData(1)
            result(j + 1) = pAIConfigData(0)
            j = CByte(j + 2)
            prescaler = AIpoint.PointAttributes.Item("High_Alarm_Limit")
            If prescaler.Value.ToSingle = 0 Then
                pAIConfigData(0) = 0S
                pAIConfigData(1) = 0S
            Else
                pAIConfigData = Converter.ToShortFloat(prescaler.Value.ToSingle)
            End If
            result(j) = pAIConfigData(1)
            result(j + 1) = pAIConfigData(0)
            j = CByte(j + 2)
            prescaler = AIpoint.PointAttributes.Item("Low_Alarm_Limit")
            If prescaler.Value.ToSingle = 0 Then
                pAIConfigData(0) = 0S
                pAIConfigData(1) = 0S
            Else
                pAIConfigData = Converter.ToShortFloat(prescaler.Value.ToSingle)
            End If
            result(j) = pAIConfigData(1)
            result(j + 1) = pAIConfigData(0)
            j = CByte(j + 2)
            prescaler = AIpoint.PointAttributes.Item("Diff_Alarm_Limit")
            If prescaler.Value.ToSingle = 0 Then
                pAIConfigData(0) = 0S
                pAIConfigData(1) = 0S
            Else
                pAIConfigData = Converter.ToShortFloat(prescaler.Value.ToSingle)
            End If
            result(j) = pAIConfigData(1)
            result(j + 1) = pAIConfigData(0)
            j = CByte(j + 2)
            prescaler = AIpoint.PointAttributes.Item("Filter_Constant")
            If prescaler.Value.ToSingle = 0 Then
                pAIConfigData(0) = 0S
                pAIConfigData(1) = 0S
            Else
                pAIConfigData = Converter.ToShortFloat(prescaler.Value.ToSingle)
            End If
            ' The last value occupies bytes 12 and 13, which fills the array exactly.
            result(j) = pAIConfigData(1)
            result(j + 1) = pAIConfigData(0)

            Return result

        End Function

        ''' <summary>
        ''' Bit i comes from the ContactType of the module's i-th input point. Values 1, 0 and 1
        ''' give binary 101, which is 5. Unlike pBuild_DIPrescaler, this method counts every input
        ''' point, not only digital ones. A ninth point with ContactType 1 would reach 256 and make
        ''' CByte throw.
        ''' </summary>
        Private Function pBuild_DIConfig(ByVal oModule As XPModule) As Byte

            Dim oDI As XPInputPoint
            Dim btName As Integer
            Dim i As Integer
            Dim result As Byte = 0
            Dim obAttr As StandardAttribute

            i = 0
            For Each oDI In oModule.XPInputPoints
                obAttr = oDI.PointAttributes.Item("ContactType")
                btName = CInt(obAttr.Value.ToSingle * 2.0 ^ i)
                result = result Or CByte(btName)
                i += 1
            Next

            Return result

        End Function

        ''' <summary>
        ''' The bit index carries on from the first module into the second. A first module with 4
        ''' points fills bits 0 to 3, and the second module starts at bit 4.
        ''' </summary>
        Private Function pBuild_DIConfig(ByVal oModule1 As XPModule, ByVal oModule2 As XPModule) As Byte

            Dim oDI As XPInputPoint
            Dim btName As Integer
            Dim i As Integer
            Dim result As Byte = 0
            Dim obAttr As StandardAttribute

            i = 0
            For Each oDI In oModule1.XPInputPoints
                obAttr = oDI.PointAttributes.Item("ContactType")
                btName = CInt(obAttr.Value.ToSingle * 2.0 ^ i)
                result = result Or CByte(btName)
                i += 1
            Next
            For Each oDI In oModule2.XPInputPoints
                obAttr = oDI.PointAttributes.Item("ContactType")
                btName = CInt(obAttr.Value.ToSingle * 2.0 ^ i)
                result = result Or CByte(btName)
                i += 1
            Next

            Return result

        End Function

        '***********************************************************************************
        '  NAME         :  pBuild_DIPrescaler               
        '***********************************************************************************
        Private Function pBuild_DIPrescaler() As Byte()

            ' Holds one prescaler byte per digital input point of the first module only, in
            ' enumeration order. That module's digital points must not outnumber its NumDIs, or
            ' the index runs past the array.
            Dim oDI As XPInputPoint
            Dim result(0 To Me.ExpModules(0).NumDIs - 1) As Byte
            Dim j As Integer = 0
            Dim prescaler As StandardAttribute
            Dim bPresc As Byte

            For Each oDI In Me.ExpModules(0).XPInputPoints
                If oDI.PointType = ePortType.Digital Then
                    prescaler = oDI.PointAttributes.Item("Prescaler")
                    bPresc = CByte(prescaler.Value.ToSingle)
                    result(j) = bPresc
                    j += 1
                End If
            Next

            Return result

        End Function

        ''' <summary>
        ''' Returns two bytes, of which only byte 0 is filled. Each output point's Type is scaled by
        ''' 4 to the power i and then shifted into the upper nibble as a Byte, dropping any higher
        ''' bits. For example, types 1 and 2 give 1 and 8, then 0x10 and 0x80, for a result of 0x90.
        ''' </summary>
        Private Function pBuild_AOConfig() As Byte()

            Dim oDO As XPOutputPoint
            Dim AOName As Integer
            Dim result(0 To 1) As Byte
            Dim i As Integer = 0
            Dim obAttr As StandardAttribute

            result(0) = 0
            result(1) = 0

            For Each oDO In Me.ExpModules(0).XPOutputPoints
                obAttr = oDO.PointAttributes.Item("Type")
                AOName = CInt(obAttr.Value.ToSingle * 4.0 ^ i)
                result(0) = result(0) Or CByte(AOName) << 4
                i += 1
            Next

            Return result

        End Function

        ''' <summary>
        ''' Bit i comes from the ContactType of the i-th output point and is placed in the upper
        ''' nibble. For example, two points of type 1 give 3, shifted to 0x30. The shift is done on
        ''' an Integer, so a fifth point with ContactType 1 gives 256 and CByte throws.
        ''' </summary>
        Private Function pBuild_DOConfig(ByVal oModule As XPModule) As Byte

            Dim oDO As XPOutputPoint
            Dim btName As Integer
            Dim i As Integer
            Dim result As Byte = 0
            Dim obAttr As StandardAttribute

            i = 0
            For Each oDO In oModule.XPOutputPoints
                obAttr = oDO.PointAttributes.Item("ContactType")
                btName = CInt(obAttr.Value.ToSingle * 2.0 ^ i)
                result = result Or CByte((btName << 4))
                i += 1
            Next

            Return result

        End Function

        ''' <summary>
        ''' Unlike the single-module overload, this one does not shift. Both modules share bits 0 to
        ''' 7, and the index continues into the second module.
        ''' </summary>
        Private Function pBuild_DOConfig(ByVal oModule1 As XPModule, ByVal oModule2 As XPModule) As Byte

            Dim oDO As XPOutputPoint
            Dim btName As Integer
            Dim i As Integer
            Dim result As Byte = 0
            Dim obAttr As StandardAttribute

            i = 0
            For Each oDO In oModule1.XPOutputPoints
                obAttr = oDO.PointAttributes.Item("ContactType")
                btName = CInt(obAttr.Value.ToSingle * 2.0 ^ i)
                result = result Or CByte(btName)
                i += 1
            Next
            For Each oDO In oModule2.XPOutputPoints
                obAttr = oDO.PointAttributes.Item("ContactType")
                btName = CInt(obAttr.Value.ToSingle * 2.0 ^ i)
                result = result Or CByte(btName)
                i += 1
            Next

            Return result

        End Function

        '***********************************************************************************
        '   NAME        :  pCalculateCDBLength
        '***********************************************************************************
        Private Sub pCalculateCDBLength()
            ' The variable part is 3 per AO, 2 per DO, 14 per AI and 1 per counter, plus the
            ' optional blocks below. For example, 1 AO, 2 DOs, 2 AIs, 4 DIs and 1 counter give 3 +
            ' 4 + 28 + 2 + 1 + 2 + 2 = 42. Adding the fixed 25 gives a CDBLength of 67.
            Dim shCDBSize As Short
            Dim shAOSize As Short = 0
            Dim shDIContactTypeSize As Short = 0
            Dim shDIPrescalerSize As Short = 0
            Dim shExtender1Size As Short = 0
            Dim shExtender2Size As Short = 0

            ' Each optional block is counted only when its point type is present. That adds 2
            ' bytes for AOs, 1 + 1 for DIs and 1 + 1 for DOs.
            If Me.mbtNumAOs > 0 Then
                shAOSize = 2
            End If
            If Me.mbtNumDIs > 0 Then
                shDIContactTypeSize = 1
                shDIPrescalerSize = shDIContactTypeSize
            End If
            If Me.mbtNumDOs > 0 Then
                shExtender1Size = 1
                shExtender2Size = shExtender1Size
            End If

            shCDBSize = CShort(3 * CByte(Me.mbtNumAOs) +
                               2 * CByte(Me.mbtNumDOs) +
                               14 * CByte(Me.mbtNumAIs) +
                               shDIContactTypeSize + shDIPrescalerSize +
                               Me.mbtNumCnts +
                               shAOSize + shExtender1Size + shExtender2Size)

            ' CByte throws if the fixed part plus the variable part exceeds 255.
            Me.mshCDBLen = CByte(XTXP_CDB_FIXED_DIM + shCDBSize)

        End Sub

        ''' <summary>
        ''' Returns the size without storing it. shCDBSize here holds this method's own total. With
        ''' 2 AIs, 4 DIs, 1 counter and 1 AO, the first branch gives 34 and the AO term gives 10, so
        ''' the total is 6 + 34 + 26 + 10 = 76. With no AIs, 8 DIs and no counters or AOs, the total
        ''' is 6 + 24 + 26 = 56.
        ''' </summary>
        Private Function pCalculateDDBLength() As Short

            Dim shCDBSize As Short
            Dim shDDBSize As Short = 0
            Dim shAOsSize As Short = 0

            If Me.mbtNumAIs <> 0 Then
                ' CByte throws if the DI and AI totals together exceed 255.
                shDDBSize = CShort(2 * (CByte(Me.mbtNumDIs + Me.mbtNumAIs) + 1 + Me.mbtNumCnts) + Me.mbtNumDIs + 4 * Me.mbtNumAIs + 2 + 4 * Me.mbtNumCnts)
            Else
                shDDBSize = CShort(2 * CByte(Me.mbtNumDIs + Me.mbtNumCnts) + Me.mbtNumDIs + 4 * Me.mbtNumCnts)
            End If

            shAOsSize = CShort(2 * Me.mbtNumAOs + 2 * Me.mbtNumAIs + 4 * Me.mbtNumCnts)
            shCDBSize = CShort(6 + shDDBSize + XTXP_SHDB_FIXED_DIM + shAOsSize)

            Return shCDBSize

        End Function

        ''' <summary>
        ''' Writes exportString to a text file named after the modules. The file starts with a title
        ''' line and a blank line, followed by the exported text.
        ''' </summary>
        Private Sub pLogExport(ByVal exportString As String)

            Dim oModule As XPModule
            ' Starts as Nothing, which concatenation treats as empty. With no modules, the name
            ' and the title are just "Export".
            Dim suffix As String = Nothing
            Dim savePath As String
            Dim swr As System.IO.StreamWriter

            For Each oModule In Me.ExpModules
                suffix &= "_" & oModule.Name
            Next

            savePath = "C:\Documents and Settings\jsmith\Desktop\Export" & suffix & ".txt"
            ' The writer opens the file in overwrite mode, so an earlier export for the same
            ' module set is replaced.
            swr = New System.IO.StreamWriter(savePath)
            swr.WriteLine("Export" & suffix)
            swr.WriteLine()
            swr.WriteLine(exportString)
            swr.Close()

        End Sub


#End Region

    End Class

End Namespace
