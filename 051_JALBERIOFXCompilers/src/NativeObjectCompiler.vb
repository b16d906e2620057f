' Builds the CDB image of a native object straight from its items' firmware info. Byte 0 holds the
' CDB length and bytes 1–2 the firmware ID. Each input's and attribute's raw bytes go at its
' firmware offset plus 3. Attribute values are first re-encoded into the attribute's own
' FWInfo.Raw buffer, so compiling also rewrites that buffer. ExportObject returns Nothing.
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Objects.Iom

Namespace JALBERIO.FX.Compilers
    Public Class NativeObjectCompiler : Inherits ObjectCompiler


        Public Overrides Function CompileObject(ByVal appObj As FX.Objects.AppObject) As Byte()
            Dim arrCDB As Byte() = Nothing
            Dim arrFwId As Byte()
            Dim arrAttVal As Byte()
            Dim StructFieldValue As Byte()
            Dim i As Integer = 0
            Dim j As Short
            Dim oExportGenerator As ExportGenerator = Nothing
            Dim oAttribute As JALBERIO.FX.Objects.Attribute
            Dim oNativeInput As JALBERIO.FX.Objects.Input



            'Compile arrCDB size
            ReDim arrCDB(appObj.FWDimension.CDB - 1)
            ' The length is narrowed to one byte, so the CDB must be at most 255 bytes long.
            arrCDB(0) = appObj.FWDimension.CDB


            'Compile Firmware ID - a008
            arrFwId = BitConverter.GetBytes(CType(appObj, JALBERIO.FX.Objects.NativeObject).FwID)
            arrFwId = ExportManager.SwapBytes(arrFwId)
            ' The firmware ID fills bytes 1–2. Together with the length byte, this is why every
            ' item offset below is shifted by 3.
            arrFwId.CopyTo(arrCDB, 1)

            'Compile Inputs
            If Not appObj.Inputs Is Nothing Then

                For Each oNativeInput In appObj.Inputs
                    ' Input bytes are taken as stored; only attributes are re-encoded first.
                    CType(oNativeInput, JALBERIO.FX.Objects.ObjectItem).FWInfo.Raw.CopyTo(arrCDB, CInt(CType(oNativeInput, JALBERIO.FX.Objects.ObjectItem).FWInfo.Offset) + 3)
                Next

            End If

            'Compile arrStruct
            If Not appObj.Attributes Is Nothing Then
                For Each oAttribute In appObj.Attributes
                    ' Attributes without firmware info are skipped and leave their bytes in the
                    ' image zero.
                    If oAttribute.FWInfo IsNot Nothing Then
                        If TypeOf oAttribute Is JALBERIO.FX.Objects.BehaviorAttribute Then
                            Dim behaviorAttribute As JALBERIO.FX.Objects.BehaviorAttribute = CType(oAttribute, JALBERIO.FX.Objects.BehaviorAttribute)
                            ' A behaviour attribute is encoded as a single byte, the raw value of
                            ' its current state.
                            Dim currentStateArray() As Byte = New Byte() {behaviorAttribute.CurrentState().RawValue}
                            arrAttVal = currentStateArray
                        Else
                            If Not TypeOf oAttribute.Type Is JALBERIO.Common.Types.IStructType Then
                                If (TypeOf oAttribute Is JALBERIO.FX.Objects.UnitDependentAttribute) Then
                                    arrAttVal = CType(oAttribute, JALBERIO.FX.Objects.UnitDependentAttribute).GetRawValue()
                                Else
                                    arrAttVal = Converter.ValueToRaw(oAttribute, True)
                                End If
                            Else
                                ' A struct is packed field after field into a buffer of the
                                ' attribute's firmware size. Nested structs are flattened by
                                ' _getAttFieldValue.
                                ReDim arrAttVal(oAttribute.FWInfo.Size - 1)
                                j = 0
                                For Each field As IFieldItem In DirectCast(oAttribute, JALBERIO.Common.Items.StructItem).Fields
                                    'Write struct field value In byte array
                                    StructFieldValue = _getAttFieldValue(field)
                                    StructFieldValue.CopyTo(arrAttVal, j)
                                    j = j + StructFieldValue.GetLength(0)
                                Next
                            End If
                        End If
                        ' Clearing first means a value shorter than the buffer leaves zeros, not
                        ' old bytes, in the rest of the buffer.
                        System.Array.Clear(oAttribute.FWInfo.Raw, 0, oAttribute.FWInfo.Size)
                        arrAttVal.CopyTo(oAttribute.FWInfo.Raw, 0)

                        ' The whole raw buffer is copied into the image, including any cleared
                        ' tail.
                        oAttribute.FWInfo.Raw.CopyTo(arrCDB, CInt(CType(oAttribute, JALBERIO.FX.Objects.ObjectItem).FWInfo.Offset) + 3)

                    End If
                Next
            End If

            Return arrCDB

        End Function

        Public Overrides Function ExportObject(ByVal appObj As FX.Objects.AppObject) As String
            Return Nothing
        End Function

        ''' <summary>
        ''' Flattens a field depth-first: a struct's sub-fields are concatenated in order, and a
        ''' leaf field is converted by ValueToRaw.
        ''' </summary>
        Private Shared Function _getAttFieldValue(ByVal [field] As JALBERIO.Common.Items.IFieldItem) As Byte()
            If TypeOf [field].Type Is JALBERIO.Common.Types.StructType = True Then
                Dim lstRaw As New List(Of Byte)
                For Each subField As IFieldItem In DirectCast([field], JALBERIO.Common.Items.StructItem).Fields
                    lstRaw.AddRange(_getAttFieldValue(subField))
                Next
                Return lstRaw.ToArray()
            Else
                Return JALBERIO.Common.Items.Converter.ValueToRaw([field], True)
            End If

            Return Nothing

        End Function

    End Class
End Namespace
