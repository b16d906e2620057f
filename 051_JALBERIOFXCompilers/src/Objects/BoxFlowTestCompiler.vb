Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Compilers.Objects.Interfaces
Imports JALBERIO.Utilities.Converters

Namespace JALBERIO.FX.Compilers.Objects

    ''' <summary>
    ''' Builds the VAV testing table: a 4-byte preamble (2 reserved, total items, total objects),
    ''' then for each object a 20-byte header followed by a 24-byte record for each of its points.
    ''' 16-bit fields are big-endian.
    ''' </summary>
    Public Class BoxFlowTestCompiler
        Implements IBoxFlowTestCompiler

        Private Const DIM_OBJECT_HEADER As Integer = 20
        Private Const DIM_ITEM_RECORD As Integer = 24
        Private Const DIM_ITEM_NAME As Integer = 16

        Private moTypeBuilder As TypeBuilderEx

        Public Sub New(ByVal typeBuilder As TypeBuilderEx)
            moTypeBuilder = typeBuilder
        End Sub

        Public Function Compile(ByVal objsInfo As List(Of IObjectCompilingInfo)) As Byte() Implements IBoxFlowTestCompiler.Compile
            Dim totalItems As Integer = 0
            Dim index As Integer = 4
            Dim table() As Byte

            For Each objInfo As IObjectCompilingInfo In objsInfo
                totalItems += objInfo.Items.Count
            Next

            table = New Byte(4 + objsInfo.Count * DIM_OBJECT_HEADER + totalItems * DIM_ITEM_RECORD - 1) {}
            table(2) = CByte(totalItems)
            table(3) = CByte(objsInfo.Count)

            For Each objInfo As IObjectCompilingInfo In objsInfo
                pCompileObjectHeader(objInfo).CopyTo(table, index)
                index += DIM_OBJECT_HEADER

                For Each item As ItemCompilingInfo In objInfo.Items
                    pCompileItemRecord(item).CopyTo(table, index)
                    index += DIM_ITEM_RECORD
                Next
            Next

            Return table
        End Function

        ' FwID, number of points, then the test mode in the last two bytes.
        Private Function pCompileObjectHeader(ByVal objInfo As IObjectCompilingInfo) As Byte()
            Dim header(DIM_OBJECT_HEADER - 1) As Byte

            BaseConverter.SwapBytes(BitConverter.GetBytes(objInfo.FwID)).CopyTo(header, 0)
            BaseConverter.SwapBytes(BitConverter.GetBytes(CShort(objInfo.Items.Count))).CopyTo(header, 2)
            BaseConverter.SwapBytes(BitConverter.GetBytes(objInfo.TestMode)).CopyTo(header, DIM_OBJECT_HEADER - 2)

            Return header
        End Function

        ' Flags (permanent in bit 2, direction below), size, reference, exponent, 0, type ID, then
        ' the first 16 characters of the name, reversed.
        Private Function pCompileItemRecord(ByVal item As ItemCompilingInfo) As Byte()
            Dim record(DIM_ITEM_RECORD - 1) As Byte
            Dim itemType As JALBERIO.Common.Types.Type = moTypeBuilder.Build(item.TypeID)
            Dim name As String = StringConverter.Mid(item.Description, 0, DIM_ITEM_NAME)

            record(0) = CByte((If(item.IsPermanent, 1, 0) << 2) Or CInt(item.Direction))
            record(1) = CByte(itemType.Length)
            BaseConverter.SwapBytes(BitConverter.GetBytes(Convert.ToInt16(item.Reference, 16))).CopyTo(record, 2)
            record(4) = itemType.TypeInfo.Factor
            BaseConverter.SwapBytes(BitConverter.GetBytes(CShort(itemType.NumericID))).CopyTo(record, 6)

            For i As Integer = 0 To name.Length - 1
                record(8 + i) = Convert.ToByte(name.Chars(i))
            Next
            Array.Reverse(record, 8, DIM_ITEM_NAME)

            Return record
        End Function

    End Class

End Namespace
