' Converts between the raw byte form of device values and typed ItemValue objects, and builds
' default, invalid and parsed values from type descriptions. RawToValue reads bytes by native
' encoding and applies the NumericType linear scale; ValueToRaw removes that scale and re-encodes,
' so both directions must agree on encoding and coefficients. The BaseItem overloads walk struct
' fields in order, slicing or filling consecutive byte runs by each field's declared Size, and
' recurse into nested structs. Most methods report an unhandled type with a message box and then
' return Nothing.
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Values
    Public Class Converter

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Formatta il rawValue con il tipo di variabile passata per ottenere un valore
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Overloads Shared Function RawToValue(ByVal varType As ItemType, ByVal rawValue As Byte()) As ItemValue

            ' Decodes one non-struct value: numeric types are read by native encoding, scaled and
            ' checked against the invalid value; enumeration and digital types map the first byte
            ' to a state; analog signals are read as a signed 16-bit number without scaling.
            ' Struct types, and types that are neither VariableType nor SignalType, give Nothing.
            Dim dValue As Single = 0.0
            Dim bInvalid As Boolean
            Dim varASType As VariableType
            Dim dgiType As DigitalType
            Dim enmType As EnumType
            Dim numType As NumericType
            Dim signType As SignalType
            Dim newItemValue As ItemValue = Nothing

            If TypeOf varType Is VariableType Then
                varASType = DirectCast(varType, VariableType)
                If TypeOf varType Is NumericType Then
                    Select Case varASType.NativeType
                        Case eNativeType.SN1
                            ' Sign-extends the single byte: 0xFF gives (255 Xor 128) - 128 = -1,
                            ' while 0x05 gives 133 - 128 = 5.
                            dValue = Convert.ToSingle((CInt(rawValue(0)) Xor &H80) - &H80)
                        Case eNativeType.UN1
                            dValue = Convert.ToSingle(rawValue(0))
                        Case eNativeType.SN2
                            ' BitConverter reads the leading bytes in the machine's byte order;
                            ' extra bytes are ignored and too few bytes throw ArgumentException.
                            dValue = BitConverter.ToInt16(rawValue, 0)
                        Case eNativeType.UN2
                            dValue = Convert.ToSingle(BitConverter.ToUInt16(rawValue, 0))
                        Case eNativeType.Float
                            ' This one bit pattern is not reinterpreted as a float; it is replaced
                            ' by the fixed number below, which ValueToRaw writes back as 32-bit
                            ' integer bytes.
                            If BitConverter.ToInt32(rawValue, 0) = &H7F810000 Then
                                dValue = 2.1391606E+09
                            Else
                                dValue = BitConverter.ToSingle(rawValue, 0)
                            End If
                        Case eNativeType.ShortFloat
                            ' No decoding happens here, so dValue stays 0 and the scaling below
                            ' turns it into ACoef * 10^BCoef * CCoef.
                            MsgBox("Converter, RawToValue: VariableType not managed!")
                    End Select

                    numType = varType
                    ' Scaled value = ACoef * 10^BCoef * (raw + CCoef); with ACoef 1, BCoef -1 and
                    ' CCoef 0, a raw 250 becomes 25.0.
                    dValue = Convert.ToSingle(numType.ACoef * 10 ^ numType.BCoef * (dValue + numType.CCoef))
                    ''Del(La gestione invalid dell'item e non della variable)
                    bInvalid = False
                    ' The invalid test runs on the scaled value and needs exact Single equality
                    ' with InvalidValue.
                    If numType.ExistInvalid Then
                        If dValue = numType.InvalidValue Then
                            bInvalid = True
                        End If
                    End If
                    newItemValue = New NumericValue(dValue, bInvalid)

                ElseIf TypeOf varType Is EnumType Then
                    enmType = varType
                    ' Only the first byte is used, widened to Short, as the argument to
                    ' CurrentState.
                    newItemValue = New EnumValue(enmType.CurrentState(CShort(rawValue(0))))
                ElseIf TypeOf varType Is StructType Then
                    '' do nothing
                Else
                    MsgBox("Converter, RawToValue: VariableType not managed!")
                End If

            ElseIf TypeOf varType Is SignalType Then
                signType = DirectCast(varType, SignalType)
                If TypeOf signType Is AnalogType Then
                    'easy: in sm devo convertire il raw in signed integer
                    'come faccio se signtype non e' il punto di arrivo?
                    dValue = BitConverter.ToInt16(rawValue, 0)
                    ' Analog signals skip NumericType scaling and are never flagged invalid.
                    newItemValue = New NumericValue(dValue, False)
                ElseIf TypeOf signType Is DigitalType Then
                    dgiType = DirectCast(signType, DigitalType)
                    newItemValue = New EnumValue(dgiType.CurrentState(rawValue(0)))
                End If
            End If

            Return newItemValue
        End Function

        ''' -----------------------------------------------------------------------------
        ''' <summary>
        ''' Calcola i valori dei campi di una struct dato il raw value
        ''' </summary>
        ''' -----------------------------------------------------------------------------
        Public Overloads Shared Sub RawToValue(ByVal item As BaseItem, ByVal rawValue() As Byte)
            ' Fills each field of a struct item from consecutive slices of rawValue: lStart
            ' advances by each field's Size, so fields of sizes 2, 1 and 4 take bytes 0-1, 2 and
            ' 3-6. Non-struct fields are decoded by the ItemType overload and stored in the
            ' field's Value. A rawValue shorter than the fields' total makes Array.Copy throw.
            Dim lStart As Integer = 0
            Dim newItemValue As ItemValue
            Dim currVarType As VariableType
            Dim msg As String
            Dim newRawVal() As Byte
            If TypeOf item.VarType Is StructType Then
                For Each fI As FieldItem In item.Fields
                    currVarType = fI.VarType
                    ReDim newRawVal(currVarType.Size - 1)
                    Array.Copy(rawValue, lStart, newRawVal, 0, newRawVal.Length)
                    lStart = lStart + newRawVal.Length
                    If TypeOf currVarType Is StructType Then
                        ' fI is passed as an item, so this call resolves to this Sub and decodes
                        ' the nested struct's fields in place from its own slice.
                        RawToValue(fI, newRawVal)
                    Else
                        newItemValue = RawToValue(currVarType, newRawVal)
                        fI.Value = newItemValue
                    End If
                Next
            Else
                msg = "ValueToRaw: it works only with StructType"
                MsgBox(msg)
            End If
        End Sub

        ''' <summary>
        ''' Calcola il valore nativo dato il valore dell'abstraction, non puo' accadere che varType non sia una VariableType
        ''' (questo perche' partendo dalla BaseItem e' gia' stata fatta una scrematura)
        ''' </summary>
        Public Overloads Shared Function ValueToRaw(ByVal varType As ItemType, ByVal val As ItemValue) As Byte()

            ' Encodes one numeric or enumeration value: numeric values first lose the scale, then
            ' are narrowed to the native width; enumerations become their state number in a single
            ' byte. If varType is not a VariableType, bRawVal is never assigned and Nothing is
            ' returned.
            Dim bRawVal() As Byte
            Dim bRawValShort() As Byte
            Dim varASType As VariableType
            Dim numType As NumericType

            Dim msg As String
            Dim bValue As Byte
            Dim dValue As Single
            If TypeOf varType Is VariableType Then
                varASType = DirectCast(varType, VariableType)
                If TypeOf varType Is NumericType Then
                    'Questo nella signB di ogni variabile che non e' una stringa
                    numType = CType(varType, NumericType)
                    dValue = CType(val, NumericValue).Value
                    ' Inverse of the RawToValue scaling: raw = value / (ACoef * 10^BCoef) - CCoef,
                    ' so 25.0 with ACoef 1, BCoef -1 and CCoef 0 gives 250.
                    dValue = Convert.ToSingle(dValue / (numType.ACoef * 10 ^ numType.BCoef) - numType.CCoef)
                    Select Case varASType.NativeType
                        Case eNativeType.SN1
                            ReDim bRawValShort(0)
                            ' Convert.ToSByte rounds and range-checks, then the mask keeps the
                            ' two's-complement byte, so -1 becomes 0xFF; values outside -128..127
                            ' throw OverflowException.
                            bRawValShort(0) = Convert.ToByte(CInt(Convert.ToSByte(dValue)) And &HFF)
                            bRawVal = bRawValShort
                        Case eNativeType.UN1
                            ReDim bRawValShort(0)
                            ' Convert.ToByte rounds half to even, so 2.5 gives 2, and values
                            ' outside 0..255 throw OverflowException.
                            bRawValShort(0) = Convert.ToByte(dValue)
                            bRawVal = bRawValShort
                        Case eNativeType.SN2
                            ' Convert rounds and throws OverflowException outside the Int16 or
                            ' UInt16 range; GetBytes uses the machine's byte order, as RawToValue
                            ' does when reading.
                            bRawVal = BitConverter.GetBytes(Convert.ToInt16(dValue))
                        Case eNativeType.UN2
                            bRawVal = BitConverter.GetBytes(Convert.ToUInt16(dValue))
                        Case eNativeType.ShortFloat
                            bRawVal = ExportManager.ToShortFloat(dValue)
                        Case eNativeType.Float
                            ' The fixed value RawToValue produces for its special bit pattern is
                            ' written as integer bytes instead of float bits; the comparison
                            ' happens after unscaling.
                            If dValue = 2.1391606E+09F Then
                                bRawVal = BitConverter.GetBytes(Convert.ToInt32(dValue))
                            Else
                                bRawVal = BitConverter.GetBytes(dValue)
                            End If
                    End Select
                ElseIf TypeOf varType Is EnumType Then
                    ' The enumeration's numeric Value goes into one byte; values outside 0..255
                    ' throw OverflowException.
                    bValue = Convert.ToByte(CType(val, EnumValue).Value)
                    ReDim bRawValShort(0)
                    bRawValShort(0) = bValue
                    bRawVal = bRawValShort
                Else
                    msg = "ValueToRaw: Type to manage"
                    MsgBox(msg)
                    Return Nothing
                End If
            End If
            Return bRawVal
        End Function

        Public Overloads Shared Function ValueToRaw(ByVal item As BaseItem, ByVal reverse As Boolean) As Byte()
            ' Builds the full byte image of an item: a struct gets a buffer of its declared Size,
            ' filled field by field at offsets advanced by each field's Size, recursing into
            ' nested structs; any other item is encoded by the type overload. reverse is passed
            ' down, so ExportManager.SwapBytes is applied to each leaf value separately, never to
            ' the struct buffer as a whole.
            Dim currVarType As VariableType = item.VarType
            Dim fldRawVal() As Byte
            Dim retRawVal() As Byte
            Dim startIndex As Integer
            If TypeOf currVarType Is StructType Then
                ReDim retRawVal(currVarType.Size - 1)
                startIndex = 0
                For Each field As FieldItem In item.Fields
                    fldRawVal = ValueToRaw(field, reverse)
                    fldRawVal.CopyTo(retRawVal, startIndex)
                    startIndex = startIndex + field.VarType.Size
                Next
            Else
                If reverse Then
                    retRawVal = ExportManager.SwapBytes(ValueToRaw(currVarType, item.Value))
                Else
                    retRawVal = ValueToRaw(currVarType, item.Value)
                End If
            End If
            Return retRawVal
        End Function

        Public Shared Function GetInvalid(ByVal varType As VariableType) As ItemValue
            ' Returns Nothing when varType is Nothing or has no invalid value; numeric invalids
            ' carry InvalidValue with the flag set, enumerations use InvalidState.
            If Not varType Is Nothing AndAlso varType.ExistInvalid = True Then
                If TypeOf varType Is NumericType Then
                    Return New NumericValue(CType(varType, NumericType).InvalidValue, True)
                ElseIf TypeOf varType Is EnumType Then
                    Return New EnumValue(DirectCast(varType, EnumType).InvalidState)
                Else
                    MsgBox("Converter_GetInvalid: type to manage " & varType.ID)
                End If
            End If
            Return Nothing
        End Function

        Public Shared Function GetFictiousDefault(ByVal varType As VariableType) As ItemValue
            ' Placeholder values: 0 for numerics and the raw code 255 for enumerations, neither
            ' flagged invalid; the enumeration gets no state name, so its ToString returns
            ' Nothing.
            If Not varType Is Nothing Then
                If TypeOf varType Is NumericType Then
                    Return New NumericValue(0.0F, False)
                ElseIf TypeOf varType Is EnumType Then
                    Return New EnumValue(255, False)
                Else
                    MsgBox("Converter_GetFictiousDefault: type to manage " & varType.ID)
                End If
            End If
            Return Nothing
        End Function

        Public Overloads Shared Function GetDefault(ByVal varType As VariableType) As ItemValue
            ' Defaults are 0 for numerics, the first entry of States for enumerations and empty
            ' text for textual types; struct types return Nothing.
            If Not varType Is Nothing Then
                If TypeOf varType Is NumericType Then
                    Return New NumericValue(0.0F, False)
                ElseIf TypeOf varType Is EnumType Then
                    Dim enumT As EnumType = DirectCast(varType, EnumType)
                    Return New EnumValue(enumT.States(0))
                ElseIf TypeOf varType Is StructType Then
                    'do nothing
                ElseIf TypeOf varType Is TextualType Then
                    Return New TextValue("")
                ElseIf TypeOf varType Is TextualType Then
                    Return New TextValue("")
                Else
                    MsgBox("Converter_GetDefault(ByVal varType As VariableType): type to manage " & varType.ID)
                End If
            End If
            Return Nothing
        End Function

        Public Overloads Shared Function GetDefault(ByVal varType As VariableType, ByVal defValue As String) As ItemValue
            ' Parses defValue by type: numbers through CSng, which follows the current culture's
            ' decimal separator and throws InvalidCastException on non-numeric text, and
            ' enumerations through CShort into CurrentState. Struct types return Nothing.
            Dim newValue As ItemValue = Nothing
            If TypeOf varType Is NumericType Then
                newValue = New NumericValue(CSng(defValue), False)
            ElseIf TypeOf varType Is EnumType Then
                Dim enumT As EnumType = DirectCast(varType, EnumType)
                newValue = New EnumValue(enumT.CurrentState(CShort(defValue)))
            ElseIf TypeOf varType Is StructType Then
                'do nothing
            ElseIf TypeOf varType Is TextualType Then
                Dim txtType As TextualType = DirectCast(varType, TextualType)
                newValue = New TextValue(defValue)
            Else
                MsgBox("Converter_GetDefault(ByVal varType As VariableType, ByVal defValue As String): type to manage " & varType.ID)
            End If

            Return newValue
        End Function


        Public Overloads Shared Function GetDefault(ByVal signType As SignalType) As ItemValue
            ' Analog signals default to their Min; any other signal is cast to DigitalType, which
            ' throws InvalidCastException if it is not one, and gets the state for 0.
            If TypeOf signType Is AnalogType Then
                Dim aType As AnalogType = DirectCast(signType, AnalogType)
                Return New NumericValue(aType.Min, False)
            Else
                Dim dType As DigitalType = DirectCast(signType, DigitalType)
                Return New EnumValue(dType.CurrentState(0))
            End If
        End Function

        Public Shared Function GetValue(ByVal varType As VariableType, ByVal value As String) As ItemValue
            ' Parses text into a value of varType; for types not handled newValue stays
            ' unassigned, so Nothing is returned.
            Dim newValue As ItemValue
            If TypeOf varType Is NumericType Then
                newValue = New NumericValue(CSng(value), False)
            ElseIf TypeOf varType Is EnumType Then
                Dim enumT As EnumType = DirectCast(varType, EnumType)
                Dim shValue As Short
                Try
                    ' The text is first taken as a state number; if that conversion or the
                    ' CurrentState lookup throws, the catch passes the text itself to States.
                    shValue = Convert.ToInt16(value)
                    newValue = New EnumValue(enumT.CurrentState(shValue))
                Catch ex As Exception
                    newValue = New EnumValue(enumT.States(value))
                End Try
            ElseIf TypeOf varType Is StructType Then
                Dim structT As StructType = DirectCast(varType, StructType)
                Dim arFloat() As Single = StructManager.GetArray(value)
                newValue = New StructValue(arFloat)
            ElseIf TypeOf varType Is TextualType Then
                newValue = New TextValue
                newValue.SetValue(value)
            Else
                MsgBox("Converter_GetValue: type to manage " & varType.ID)
            End If
            Return newValue
        End Function

        Public Shared Function GetValue(ByVal signType As SignalType, ByVal value As String) As ItemValue
            If TypeOf signType Is AnalogType Then
                ' Analog text is parsed with CSng and digital text with CShort into CurrentState;
                ' both follow the current culture and throw InvalidCastException on non-numeric
                ' input.
                Return New NumericValue(CSng(value), False)
            ElseIf TypeOf signType Is DigitalType Then
                Dim dType As DigitalType = DirectCast(signType, DigitalType)
                Return New EnumValue(dType.CurrentState(CShort(value)))
            Else
                MsgBox("Converter_GetValue: type to manage " & signType.Name)
            End If
            Return Nothing
        End Function

        Public Shared Function SetDecimalPoint(ByVal val As String) As String
            ' Rewrites val so its decimal mark matches the current culture: under a "." culture
            ' "12,5" becomes "12.5", under a "," culture the reverse. Every occurrence of the
            ' other mark is replaced. Any other culture separator returns Nothing.
            Dim currentCultureDecimalSeparator As String = _
System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

            Select Case currentCultureDecimalSeparator
                Case "."
                    If InStr(val, ",") = 0 Then
                        Return val
                    Else
                        Return val.Replace(",", ".")
                    End If
                Case ","
                    If InStr(val, ".") = 0 Then
                        Return val
                    Else
                        Return val.Replace(".", ",")
                    End If
                Case Else

            End Select
            Return Nothing
        End Function

        ''' <summary>
        ''' Se la variabile esce dal range, lo setto a max o a min
        ''' </summary>
        Public Shared Function OutOfRange(ByVal type As VariableType, ByVal val As ItemValue) As Boolean
            ' Only reports whether val lies outside MinValue..MaxValue; the bounds count as
            ' inside, val is not changed, and non-numeric types give False. With MinValue 0 and
            ' MaxValue 100, 100 gives False and 100.5 gives True.
            Dim value As Single = val.ToSingle
            Dim isOut As Boolean = False

            If TypeOf type Is NumericType Then
                Dim numT As NumericType = DirectCast(type, NumericType)
                If value < numT.MinValue Or value > numT.MaxValue Then
                    isOut = True
                End If
            End If

            Return isOut
        End Function
    End Class
End Namespace
