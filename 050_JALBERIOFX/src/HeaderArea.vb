' Splits the distributed header area of a firmware database into tables and rebuilds it. The
' constructor records the input size and parses the fixed-size header, pointer, device address and
' descriptor tables. It then parses up to four more tables located through 4-byte pointers. Area
' concatenates the tables in that order into an array the size of the original.
Namespace JALBERIO.FX
	Public Class HeaderArea
        Inherits CDBArea

        'Common for every FWDB
        Protected Friend Const HEADER_OF_DISTRIBUTED_LENGTH As Byte = 24
        ''' <summary>
        ''' Holds four 4-byte pointers, read in this order: global reference, cross, LON cross and
        ''' array tables.
        ''' </summary>
        Private Const POINTERS_TABLE_LENGTH As Byte = 16
        Private Const POINTER_SIZE As Byte = 4
        Private Const DEVICE_ADDRESS_TABLE_LENGTH As Byte = 32
        Protected Friend Const DESCRIPTOR_SIZE As Byte = 10
        Private Const GLOBAL_REF_HEADER As Byte = 6
        Private Const GLOBAL_REF_TABLE_LENGTH As Byte = 2
        Private Const GLOBAL_REF_SIZE As Byte = 8

        Private Const N2_DESCRIPTION_TABLE_HEADER_LENGTH As Byte = 3 '<Nbr of NVi> <Nbr of NCi> <Nbr of NVo>
        Private Const N2_REF_SIZE As Byte = 4
        Private Const N2_NUM_OF_VARS_LENGTH As Byte = 1
        Private Const LON_TABLE_LENGTH As Byte = 2

        ''' <summary>
        ''' The 1-based position of the descriptor count inside the header, so the byte read is
        ''' area(21).
        ''' </summary>
        Private Const NUMBER_OF_DESCRIPTORS_POSITION As Integer = 22

        Private miAreaLength As Integer

        Public Sub New(ByVal area As Byte(), ByVal fwCode As Short, ByVal description As String)
            MyBase.New(fwCode, description)
            ' nCDBbase
            moTables = New CDBTables
            ' Set before splitting so Area returns an array as long as the input. If the tables
            ' cover fewer bytes, the end of the array stays zero.
            miAreaLength = area.GetLength(0) - 1
            pSplitArea(area)
        End Sub

#Region " Properties "

        Public Overrides ReadOnly Property Area() As Byte()
            Get
                Dim fullArea As Byte()
                Dim index As Integer

                ReDim fullArea(miAreaLength)

                Dim _Enumerator As IEnumerator = moTables.GetEnumerator
                While _Enumerator.MoveNext
                    Dim table As CDBTable = _Enumerator.Current

                    Array.Copy(table.Area, 0, fullArea, index, table.Area.GetLength(0))
                    index += table.Area.GetLength(0)

                End While

                Return fullArea
            End Get
        End Property

#End Region

#Region " Splitt Table "
        ''' <summary>
        ''' The fixed tables follow one another from offset 0: header 0-23, pointers 24-39, device
        ''' addresses 40-71, and descriptors from 72. The remaining tables are found through
        ''' pointerIndex, which walks the pointer table while index tracks the fixed layout. A zero
        ''' pointer skips its table.
        ''' </summary>
        Private Sub pSplitArea(ByVal area As Byte())
            Dim length As Integer
            Dim nbrOfNVo As Integer
            Dim nbrOfNVi As Integer
            Dim nbrOfNCi As Integer
            Dim nbrOfLonVars As Integer
            Dim index As Integer
            Dim pointerIndex As Integer
            Dim startIndex As Long
            Dim LonArea(1) As Byte
            Dim nv_numOfVarsArea(0) As Byte
            Dim globalRefArea(1) As Byte

            ' nHeader Area
            moTables.Add(CreateCDBTable(area, index, HEADER_OF_DISTRIBUTED_LENGTH, eCDBApplicationTable.DistributedHeader))
            index += HEADER_OF_DISTRIBUTED_LENGTH

            ' nPointer Table
            pointerIndex = index
            moTables.Add(CreateCDBTable(area, index, POINTERS_TABLE_LENGTH, eCDBApplicationTable.DistributedPointers))
            index += POINTERS_TABLE_LENGTH

            ' nDevice Address Table
            moTables.Add(CreateCDBTable(area, index, DEVICE_ADDRESS_TABLE_LENGTH, eCDBApplicationTable.DeviceAddressTable))
            index += DEVICE_ADDRESS_TABLE_LENGTH

            ' nDescriptor Table
            length = DESCRIPTOR_SIZE * CInt(area(NUMBER_OF_DESCRIPTORS_POSITION - 1))
            moTables.Add(CreateCDBTable(area, index, length, eCDBApplicationTable.DescriptorsTable))
            index += length

            ' nGlobal Reference Table
            startIndex = pGetStartIndex(area, pointerIndex)
            If startIndex > 0 Then
                ' The first two bytes give the number of global references. The length is the
                ' 6-byte header plus 8 bytes per reference, so 4 references give 38 bytes.
                Array.Copy(area, startIndex, globalRefArea, 0, LON_TABLE_LENGTH)

                nbrOfLonVars = ExportManager.BytesToInt32(globalRefArea)
                length = GLOBAL_REF_HEADER + nbrOfLonVars * GLOBAL_REF_SIZE
                moTables.Add(CreateCDBTable(area, startIndex, length, eCDBApplicationTable.GlobalRefTable))
            End If
            pointerIndex += POINTER_SIZE

            ' nCross Table
            startIndex = pGetStartIndex(area, pointerIndex)
            If startIndex > 0 Then
                ' Same layout as the control area's cross table: three count bytes read as NCi,
                ' NVo and NVi, then 4 bytes per variable, padded to an even length.
                Array.Copy(area, startIndex, nv_numOfVarsArea, 0, N2_NUM_OF_VARS_LENGTH)
                nbrOfNCi = ExportManager.BytesToInt32(nv_numOfVarsArea)
                Array.Copy(area, startIndex + 1, nv_numOfVarsArea, 0, N2_NUM_OF_VARS_LENGTH)
                nbrOfNVo = ExportManager.BytesToInt32(nv_numOfVarsArea)
                Array.Copy(area, startIndex + 2, nv_numOfVarsArea, 0, N2_NUM_OF_VARS_LENGTH)
                nbrOfNVi = ExportManager.BytesToInt32(nv_numOfVarsArea)
                length = N2_DESCRIPTION_TABLE_HEADER_LENGTH + ((nbrOfNVi + nbrOfNVo + nbrOfNCi) * N2_REF_SIZE)
                If length Mod 2 <> 0 Then
                    length += 1
                End If
                moTables.Add(CreateCDBTable(area, startIndex, length, eCDBApplicationTable.N2CrossTable))
            End If
            pointerIndex += POINTER_SIZE

            ' nLon Cross table
            startIndex = pGetStartIndex(area, pointerIndex)
            If startIndex > 0 Then
                Array.Copy(area, startIndex, LonArea, 0, LON_TABLE_LENGTH)
                ' The LON table's first two bytes hold its length, which is rounded up to even
                ' here, so 25 becomes 26.
                length = ExportManager.BytesToInt32(LonArea)
                If length Mod 2 <> 0 Then
                    length += 1
                End If
                moTables.Add(CreateCDBTable(area, startIndex, length, eCDBApplicationTable.LONCrossTable))
            End If
            pointerIndex += POINTER_SIZE

            'NewArrays
            startIndex = pGetStartIndex(area, pointerIndex)
            If startIndex > 0 Then
                ' The array table takes the rest of the image from its pointer.
                length = area.Length - startIndex
                moTables.Add(CreateCDBTable(area, startIndex, length, eCDBApplicationTable.ArrayStructTable))
            End If


        End Sub

        ''' <summary>
        ''' Unlike the control area, pointers here are 4 bytes, converted with
        ''' ExportManager.BytesToInt64; a result of 0 means the table is absent.
        ''' </summary>
        Private Function pGetStartIndex(ByVal area As Byte(), ByVal index As Integer) As Long
            Dim startArea(3) As Byte

            Array.Copy(area, index, startArea, 0, 4)

            Return ExportManager.BytesToInt64(startArea)
        End Function
#End Region

    End Class
End Namespace
