' Parses and rebuilds the control application area of a firmware database. The byte-array
' constructor splits the image into a fixed header, a pointer table and up to six tables located
' by 2-byte pointers, storing them in order in moTables. Area later concatenates those tables back
' into an image sized from the stored length. AddTable and ReplaceTable change the table list and
' keep that length in step, so Area stays correctly sized. SetDeviceIndex and SetFWDBFormat only
' record values on the instance.
Namespace JALBERIO.FX
	Public Class ControlApplicationArea
        Inherits CDBArea

        'Common for every formats
        Protected Friend Const STAND_ALONE_HEADER_LENGTH As Byte = 20
        ''' <summary>
        ''' The pointer table is 14 bytes, which is seven 2-byte pointers that pSplitArea reads at
        ''' offsets 20 through 32.
        ''' </summary>
        Protected Friend Const POINTERS_TABLE_LENGTH As Byte = 14
        Protected Friend Const POINTER_SIZE As Byte = 2

        Private Const OBJ_TABLE_SIZE As Byte = 2

        Private Const NVs_DEF_TABLE_HEADER_LENGTH As Byte = 2 '<Nbr of NVs>
        Private Const CPs_DEF_TABLE_HEADER_LENGTH As Byte = 2 '<Nbr of CPs>

        'nV2
        Private Const N2_DESCRIPTION_TABLE_HEADER_LENGTH As Byte = 3 '<Nbr of NVi> <Nbr of NCi> <Nbr of NVo>
        Private Const N2_REF_SIZE As Byte = 4
        Private Const N2_NUM_OF_VARS_LENGTH As Byte = 1
        Private Const LON_TABLE_LENGTH As Byte = 2
        ''' <summary>
        ''' Per-entry sizes that turn the counts stored in each table's header into that table's
        ''' length.
        ''' </summary>
        Private Const NV_LENGTH As Byte = 6

        Private Const NVs_NUM_OF_VARS_LENGTH As Byte = 1
        Private Const CP_LENGTH As Byte = 4
        Private Const CPs_NUM_OF_VARS_LENGTH As Byte = 1

        Private mshDevIndex As Short
        ''' <summary>
        ''' Upper bound of the rebuilt image. It is the input length minus one after splitting, or
        ''' -1 plus the bytes of each added table when the area is built empty.
        ''' </summary>
        Private miAreaLength As Integer

        Private mFormatType As JALBERIO.Common.Types.eCDBApplicationFormat

        ' Every Table has a Fw Database Code that specify its application version
        Public Sub New(ByVal fwCode As Short, ByVal description As String)
            MyBase.New(fwCode, description)
            ' nCDBbase
            moTables = New CDBTables
            miAreaLength = -1
        End Sub

        Public Sub New(ByVal area As Byte(), ByVal fwCode As Short, ByVal description As String)
            MyBase.New(fwCode, description)
            moTables = New CDBTables
            ' Set before splitting so Area rebuilds an image the same size as the input. Area
            ' concatenates tables without gaps, so if they cover fewer bytes than the input, the
            ' remainder at the end is zero.
            miAreaLength = area.GetLength(0) - 1
            pSplitArea(area)
        End Sub

        Public Sub New(ByVal area As Byte())
            ' No firmware code or description is known here, so -1 and an empty description are
            ' used, and each table is then renamed after its type.
            Me.New(area, -1, "")
            pUpdateTablesDescriptions()
        End Sub

#Region " Properties "

        Public Sub SetDeviceIndex(ByVal devIndex As Short)
            mshDevIndex = devIndex
        End Sub

        Public Sub SetFWDBFormat(ByVal dbFormat As JALBERIO.Common.Types.eCDBApplicationFormat)
            mFormatType = dbFormat
        End Sub

        ''' <summary>
        ''' The array is wrapped by the unsliced CreateCDBTable overload and added at the end, so it
        ''' lands after all existing tables in Area.
        ''' </summary>
        Public Sub AddTable(ByVal table As Byte(), ByVal description As String, ByVal type As eCDBApplicationTable)
            moTables.Add(CreateCDBTable(table, description, type))
            miAreaLength += table.GetLength(0)
        End Sub

        Public Overrides ReadOnly Property Area() As Byte()
            Get
                Dim fullArea As Byte()
                Dim index As Integer
                ' Sized from miAreaLength rather than from the tables. A table whose size changes
                ' outside AddTable and ReplaceTable therefore leaves the image sized for the old
                ' total.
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

#Region "public"

        ''' <summary>
        ''' Puts the new table at the list position of the first table of the same type, so Area
        ''' keeps the original order. miAreaLength is adjusted by the difference in length, so the
        ''' image is sized for the new table's length. A Nothing argument does nothing.
        ''' </summary>
        Public Sub ReplaceTable(ByVal newTable As CDBApplicationTable)
            Dim _Enumerator As IEnumerator
            Dim currentTab As CDBApplicationTable
            Dim currentType As eCDBApplicationTable
            Dim currentIndex As Integer

            If Not newTable Is Nothing Then
                currentType = newTable.Type
                currentIndex = 0
                _Enumerator = moTables.GetEnumerator
                While _Enumerator.MoveNext
                    currentTab = _Enumerator.Current
                    If currentTab.Type = currentType Then
                        Exit While
                    End If
                    currentIndex += 1
                End While


                moTables.RemoveAt(currentIndex)
                moTables.Add(newTable, currentIndex)
                ' Keeps the image size in step: replacing a 22-byte table with a 30-byte one
                ' raises the upper bound by 8.
                miAreaLength += newTable.Area.GetLength(0) - currentTab.Area.GetLength(0)
            End If

        End Sub

#End Region

#Region "Private"

        ''' <summary>
        ''' Called only from the one-argument constructor. It casts each table to
        ''' CDBApplicationTable and gives every table except the pointer table a description equal
        ''' to its eCDBApplicationTable name, replacing the empty description passed down the
        ''' constructor chain.
        ''' </summary>
        Private Sub pUpdateTablesDescriptions()
            Dim it As IEnumerator
            Dim iTable As CDBApplicationTable
            Dim iIndex As Integer
            Dim sName As String

            iIndex = 0
            it = Tables.GetEnumerator
            While it.MoveNext
                iTable = it.Current
                If iTable.Type <> eCDBApplicationTable.StandalonePointers Then
                    sName = JALBERIO.Common.Utilities.EnumStringConverter.EnumToString(Of eCDBApplicationTable)(iTable.Type)
                    iTable.setDescription(sName)
                End If

            End While

        End Sub

#End Region

#Region " Splitt Table "
        ''' <summary>
        ''' Walks the image once. The header at 0 and the pointer table at 20 are fixed. Each 2-byte
        ''' pointer read from the pointer table then gives a table's start, and a zero pointer means
        ''' that table is absent. Tables are appended in pointer order, so Area puts them back in
        ''' that order, and each table's length comes from its own header.
        ''' </summary>
        Private Sub pSplitArea(ByVal area As Byte())
            Dim length As Integer
            Dim nbrOfNVs As Integer
            Dim nbrOfCPs As Integer
            Dim objArea(1) As Byte
            Dim LonArea(1) As Byte
            Dim nv_numOfVarsArea(0) As Byte
            Dim cp_numOfVarsArea(0) As Byte
            Dim nbrOfNVi As Integer
            Dim nbrOfNCi As Integer
            Dim nbrOfNVo As Integer
            Dim cpArea(0) As Byte
            Dim index As Integer
            Dim startIndex As Long

            ' nHeader Area
            moTables.Add(CreateCDBTable(area, index, STAND_ALONE_HEADER_LENGTH, eCDBApplicationTable.StandaloneHeader))
            ' index is not moved past the pointer table. From here it steps through the pointers
            ' two bytes at a time: 20, 22, 24 and so on.
            index += STAND_ALONE_HEADER_LENGTH

            ' nPointer Table
            moTables.Add(CreateCDBTable(area, index, POINTERS_TABLE_LENGTH, eCDBApplicationTable.StandalonePointers))

            'nObjT Table
            startIndex = pGetStartIndex(area, index)
            If startIndex > 0 Then
                Array.Copy(area, startIndex, objArea, 0, LON_TABLE_LENGTH)
                ' The objects table stores its own total length in its first two bytes.
                length = ExportManager.BytesToInt32(objArea)

                moTables.Add(CreateCDBTable(area, startIndex, length, eCDBApplicationTable.ObjectsTable))

            End If
            index += POINTER_SIZE

            'nNV Table
            startIndex = pGetStartIndex(area, index)
            If startIndex > 0 Then
                ' The NV count is the second byte of the table's 2-byte header. The length is that
                ' header plus 6 bytes per NV, so 3 NVs give 2 + 18 = 20 bytes.
                Array.Copy(area, startIndex + NVs_NUM_OF_VARS_LENGTH, nv_numOfVarsArea, 0, NVs_NUM_OF_VARS_LENGTH)

                nbrOfNVs = ExportManager.BytesToInt32(nv_numOfVarsArea)
                length = NVs_DEF_TABLE_HEADER_LENGTH + nbrOfNVs * NV_LENGTH

                moTables.Add(CreateCDBTable(area, startIndex, length, eCDBApplicationTable.NVsTable))

            End If
            index += POINTER_SIZE

            'nCP Table
            startIndex = pGetStartIndex(area, index)
            If startIndex > 0 Then
                ' The CP count is likewise the second header byte, so 5 CPs give 2 + 5 * 4 = 22
                ' bytes.
                Array.Copy(area, startIndex + CPs_NUM_OF_VARS_LENGTH, cp_numOfVarsArea, 0, CPs_NUM_OF_VARS_LENGTH)

                nbrOfCPs = ExportManager.BytesToInt32(cp_numOfVarsArea)
                length = CPs_DEF_TABLE_HEADER_LENGTH + nbrOfCPs * CP_LENGTH
                moTables.Add(CreateCDBTable(area, startIndex, length, eCDBApplicationTable.CPsTable))

            End If
            index += POINTER_SIZE

            ' nV2 Cross Table
            startIndex = pGetStartIndex(area, index)

            If startIndex > 0 Then
                ' Three one-byte counts start the cross table and are read in the order NCi, NVo,
                ' NVi. Each referenced variable then takes 4 bytes after the 3-byte header.
                Array.Copy(area, startIndex, cpArea, 0, N2_NUM_OF_VARS_LENGTH)
                nbrOfNCi = ExportManager.BytesToInt32(cpArea)
                Array.Copy(area, startIndex + 1, cpArea, 0, N2_NUM_OF_VARS_LENGTH)
                nbrOfNVo = ExportManager.BytesToInt32(cpArea)
                Array.Copy(area, startIndex + 2, cpArea, 0, N2_NUM_OF_VARS_LENGTH)
                nbrOfNVi = ExportManager.BytesToInt32(cpArea)
                length = N2_DESCRIPTION_TABLE_HEADER_LENGTH + ((nbrOfNVi + nbrOfNVo + nbrOfNCi) * N2_REF_SIZE)
                ' Padded to an even length: counts summing to 2 give 3 + 8 = 11, which is rounded
                ' up to 12.
                If length Mod 2 <> 0 Then
                    length += 1
                End If
                moTables.Add(CreateCDBTable(area, startIndex, length, eCDBApplicationTable.N2CrossTable))

            End If

            index += POINTER_SIZE
            'nLon Cross table
            startIndex = pGetStartIndex(area, index)
            If startIndex > 0 Then
                ' The LON cross table also stores its total length in its first two bytes.
                Array.Copy(area, startIndex, LonArea, 0, LON_TABLE_LENGTH)
                length = ExportManager.BytesToInt32(LonArea)
                moTables.Add(CreateCDBTable(area, startIndex, length, eCDBApplicationTable.LONCrossTable))

            End If
            index += POINTER_SIZE

            startIndex = pGetStartIndex(area, index)
            If startIndex > 0 Then
                ' The CP values table runs from its pointer to the end of the image.
                length = area.Length - startIndex
                moTables.Add(CreateCDBTable(area, startIndex, length, eCDBApplicationTable.CPsValuesTable))

            End If
            index += POINTER_SIZE

            startIndex = pGetStartIndex(area, index)
            index += POINTER_SIZE

        End Sub

        ''' <summary>
        ''' Reads the 2-byte pointer at index and converts it with ExportManager.BytesToInt64. The
        ''' callers treat a result of 0 as an absent table.
        ''' </summary>
        Private Function pGetStartIndex(ByVal area As Byte(), ByVal index As Integer) As Long
            Dim startArea(1) As Byte

            Array.Copy(area, index, startArea, 0, 2)

            Return ExportManager.BytesToInt64(startArea)
        End Function
#End Region

    End Class
End Namespace
