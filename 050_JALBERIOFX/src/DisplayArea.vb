Imports JALBERIO.Common.Types

Namespace JALBERIO.FX
Public Class DisplayArea
    Inherits CDBArea

    Private Const DISP_CHECKSUM_LENGTH As Byte = 2
    Private Const DISP_SIZE_LENGTH As Byte = 2
    Private Const DISP_VERSION_LENGTH As Byte = 2
    Private Const DISP_GUUID_LENGTH As Byte = 8
    Private Const DISP_POINTERS_LENGTH As Byte = 20
    Private Const DISP_HEADER_LENGTH As Byte = 34
    Private Const DISP_POINTER_SIZE As Byte = 2
    Private Const DISP_NULL_POINTER As Integer = UInt16.MaxValue

    Private maArea() As Byte
    Private miAreaLength As Integer

    Public Sub New(ByVal area() As Byte, ByVal fwCode As Int16, ByVal description As String, ByVal cdbFormat As eCDBApplicationFormat)
        MyBase.New(fwCode, description)

        moTables = New CDBTables
        miAreaLength = area.GetLength(0) - 1
        If cdbFormat = eCDBApplicationFormat.Extended Then
            pSplitArea(area)
        Else
            maArea = area
        End If
    End Sub

    Public Overrides ReadOnly Property Area() As Byte()
        Get
            Return maArea
        End Get
    End Property

    Public Overrides ReadOnly Property Area(ByVal areaType As eAreaType) As Byte()
        Get
            Dim aTempFixed() As Byte = Nothing
            Dim aTempVariable() As Byte = Nothing
            Dim iCurrent As Integer

            If areaType = eAreaType.Fixed_Area Then
                'Loop through the areas
                For Each oTable As CDBDisplayTable In moTables
                    'Only if it is not an display variable part table
                    If (oTable.Type <> eCDBDisplayTable.DisplayVariablePart) Then
                        ReDim Preserve aTempFixed((iCurrent + oTable.Area.GetLength(0) - 1))
                        oTable.Area.CopyTo(aTempFixed, iCurrent)
                        iCurrent += oTable.Area.GetLength(0)
                    End If
                Next oTable
                Return aTempFixed
            ElseIf areaType = eAreaType.Variable_Area Then
                'Loop through the areas
                For Each oTable As CDBDisplayTable In moTables
                    'Only if it is  an display variable part table
                    If (oTable.Type = eCDBDisplayTable.DisplayVariablePart) Then
                        ReDim Preserve aTempVariable((iCurrent + oTable.Area.GetLength(0) - 1))
                        oTable.Area.CopyTo(aTempVariable, iCurrent)
                        iCurrent += oTable.Area.GetLength(0)
                    End If
                Next oTable
                Return aTempVariable
            Else
                Return Nothing
            End If
        End Get
    End Property

    Private Sub pSplitArea(ByVal area() As Byte)
        Dim iCurrent As Integer
        Dim lDisplaySize, lStartDateTimeStringPointer, lStringConfigPointer, lStartDisplaysPointer As Long
        Dim lStartSystemValuesPointer, lStartDeviceValuesPointer, lStartBinaryTypesPointer As Long
        Dim lStartExtSystemValuesPointer, lStartUserParameterPointer, lStartVariableAreaPointer, lStartEquipmentTypesPointer As Long
        Dim lVariableAreaSize As Long
        Dim iFixedAreaSize As Integer

        moTables.Add(CreateCDBTable(area, iCurrent, DISP_HEADER_LENGTH, eCDBDisplayTable.DisplayHeader))
        iCurrent = DISP_CHECKSUM_LENGTH

        'Get the size of the display area
        lDisplaySize = pGetStartIndex(area, iCurrent)

        iCurrent = DISP_CHECKSUM_LENGTH + DISP_SIZE_LENGTH + DISP_VERSION_LENGTH + DISP_GUUID_LENGTH

        'Get the start of the display string area
        lStartDisplaysPointer = pGetStartIndex(area, iCurrent)
        iCurrent += DISP_POINTER_SIZE
        'Get the start of the DateTimeString area
        lStartDateTimeStringPointer = pGetStartIndex(area, iCurrent)
        iCurrent += DISP_POINTER_SIZE
        'Get the start of the string config arae
        lStringConfigPointer = pGetStartIndex(area, iCurrent)
        iCurrent += DISP_POINTER_SIZE
        'Get the start of the System values area
        lStartSystemValuesPointer = pGetStartIndex(area, iCurrent)
        iCurrent += DISP_POINTER_SIZE
        'Get the start of the Binary type area
        lStartBinaryTypesPointer = pGetStartIndex(area, iCurrent)
        iCurrent += DISP_POINTER_SIZE
        'Get the start of the Devica values area
        lStartDeviceValuesPointer = pGetStartIndex(area, iCurrent)
        iCurrent += DISP_POINTER_SIZE
        'Get the start of the ExtSystem values area
        lStartExtSystemValuesPointer = pGetStartIndex(area, iCurrent)
        iCurrent += DISP_POINTER_SIZE
        'Get the start of the User Para Group area
        lStartUserParameterPointer = pGetStartIndex(area, iCurrent)
        iCurrent += DISP_POINTER_SIZE
        'Get the start of the variable table area
        lStartVariableAreaPointer = pGetStartIndex(area, iCurrent)
        iCurrent += DISP_POINTER_SIZE
        'Get the start of the end of the table equipment types area
        lStartEquipmentTypesPointer = pGetStartIndex(area, iCurrent)
        iCurrent += DISP_POINTER_SIZE


        iFixedAreaSize = 0
        If lStartVariableAreaPointer <> DISP_NULL_POINTER Then
            lVariableAreaSize = lStartVariableAreaPointer
            iFixedAreaSize = CInt(lDisplaySize) + DISP_POINTER_SIZE - CInt(lVariableAreaSize)
            moTables.Add(CreateCDBTable(area, lVariableAreaSize, iFixedAreaSize, eCDBDisplayTable.DisplayVariablePart))
        End If

        lVariableAreaSize = DISP_HEADER_LENGTH
        iFixedAreaSize = CInt(lDisplaySize) + DISP_POINTER_SIZE - CInt(lVariableAreaSize) - iFixedAreaSize
        moTables.Add(CreateCDBTable(area, lVariableAreaSize, iFixedAreaSize, eCDBDisplayTable.DisplayFixedPart))
    End Sub

    Private Function pGetStartIndex(ByVal area() As Byte, ByVal index As Integer) As Long
        Dim aArea(DISP_POINTER_SIZE - 1) As Byte

        Array.Copy(area, index, aArea, 0, DISP_POINTER_SIZE)

        Return ExportManager.BytesToInt64(aArea)
    End Function
End Class
End Namespace
