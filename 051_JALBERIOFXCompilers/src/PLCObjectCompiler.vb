' Compiles a PLC application object into one byte block: a 7-byte header, a per-input table and
' then the object's program code, converted from the hex string returned by CompileCode.
' CompileObject first counts external inputs and outputs up to the last connected one. From those
' counts it derives the CDB and DDB sizes and writes the counts into the NumInputs and NumOutputs
' attributes. It then copies each selected item's raw firmware bytes to its offset after the
' header. As a side effect it stores the total CDB size into appObj.FWDimension.CDB.
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Compilers

    Public Class PLCObjectCompiler
        Inherits Compilers.NativeObjectCompiler

        Private Const DIM_CDB_PLC_CDB_SIZE As Integer = 2
        Private Const DIM_CDB_PLC_DDB_SIZE As Integer = 2
        ''' <summary>
        ''' Header layout is byte 0 zero, then FwID, CDB size and DDB size at two bytes each, so 1 +
        ''' 2 + 2 + 2 = 7.
        ''' </summary>
        Private Const DIM_CDB_PLC_HEADER As Integer = 7

        Public Overrides Function CompileObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As Byte()
            'numero dei byte degli inputs connessi o outputs connessi
            Dim numInputsByte As Byte
            Dim numOutputsByte As Byte
            Dim inputsBit, outputsBit As Integer
            Dim iCDBSize, iTotalCDBSize, iTotalDDBSize As Integer
            Dim plcObj As JALBERIO.FX.Objects.PLCObject = CType(appObj, JALBERIO.FX.Objects.PLCObject)
            Dim sObjCode As String
            Dim iObjSize As Integer
            Dim objCode As Byte()
            Dim aryObjectItems As JALBERIO.FX.Objects.ObjectItem()
            Dim cdbSizeRaw As Byte()
            Dim ddbSizeRaw As Byte()
            Dim fwIDRaw As Byte()
            Dim cdbHeaderRaw As Byte()
            Dim outputCDBRaw As Byte()
            Dim inputRaw As Byte()

            'check if the appobject is plcprogram directly
            If TypeOf appObj Is JALBERIO.FX.Objects.PLC_FSM Then
                'compile the code as FourT
                sObjCode = CType(appObj, JALBERIO.FX.Objects.PLC_FSM).CompileCode(eCompileType.CompileForFourT)
            Else
                plcObj = CType(appObj, JALBERIO.FX.Objects.PLCObject)
                sObjCode = plcObj.CompileCode(eCompileType.Simple)
            End If

            'check the connected inputs
            For Each inp As JALBERIO.FX.Objects.Input In appObj.Inputs
                ' numInputsByte ends as the 1-based position, among inputs not internally
                ' connected, of the last one that is connected or has a Trend connection.
                ' Unconnected inputs after it are left out, but gaps before it are counted: three
                ' external inputs with only the second connected give 2.
                If Not inp.InternalConnected Then
                    inputsBit += 1
                    If CType(inp, JALBERIO.FX.Objects.Input).Connected Or CType(CType(inp, JALBERIO.FX.Objects.Input), JALBERIO.FX.Objects.PLCInput).ConnectionType = PLC_Connection_Type.Trend Then
                        numInputsByte = inputsBit
                    End If
                End If
            Next
            'check the connected outputs
            outputsBit = 0
            ' Outputs follow the same rule, skipping those marked Internal, so numOutputsByte is
            ' the position of the last connected or Trend output.
            For Each outp As JALBERIO.FX.Objects.Output In appObj.Outputs
                If Not outp.Internal Then
                    outputsBit += 1
                    If CType(outp, JALBERIO.FX.Objects.Output).Connected Or CType(CType(outp, JALBERIO.FX.Objects.Output), JALBERIO.FX.Objects.PLCOutput).ConnectionType = PLC_Connection_Type.Trend Then
                        numOutputsByte = outputsBit
                    End If
                End If
            Next

            ' The code arrives as a hex string at two characters per byte, so 40 characters give
            ' 20 code bytes.
            iObjSize = Len(sObjCode) \ 2
            'append outputs and the result is the number of output bytes
            iCDBSize = _calculateCDBSize(numInputsByte)   'size of inputs connected
            iTotalCDBSize = iCDBSize + iObjSize   'the total cdb size is the sum 
            appObj.FWDimension.CDB = iTotalCDBSize

            Dim iDDbTable As Integer = numOutputsByte

            'checking the number of ddb vars
            If Not (CType(appObj, JALBERIO.FX.Objects.PLCObject).PLCIntVars Is Nothing) Then
                For Each intVars As JALBERIO.FX.Objects.PLCIntVar In CType(appObj, JALBERIO.FX.Objects.PLCObject).PLCIntVars
                    'check if is constant or not
                    If Not TypeOf intVars Is JALBERIO.FX.Objects.PLCIntConstVar Then
                        iDDbTable += 1
                    End If
                Next
            End If
            ' The DDB size is one unit per counted output, plus one per non-constant PLC variable,
            ' plus the DDB size already held in FWDimension, which is read but not updated here.
            iTotalDDBSize = iDDbTable + CType(appObj, JALBERIO.FX.Objects.PLCObject).FWDimension.DDB

            'compila l'header plc 
            ReDim cdbHeaderRaw(DIM_CDB_PLC_HEADER - 1)
            cdbHeaderRaw(0) = 0
            ' FwID goes through BitConverter and ExportManager.SwapBytes into bytes 1 onward. The
            ' offset then advances by 2, so the layout expects a two-byte FwID.
            fwIDRaw = ExportManager.SwapBytes(BitConverter.GetBytes(CType(appObj, JALBERIO.FX.Objects.NativeObject).FwID))
            Dim offset As Integer = 1
            ' CDBHDR.FwID Fixed
            fwIDRaw.CopyTo(cdbHeaderRaw, offset)

            'calcolo il CDBData.CDBSize
            cdbSizeRaw = ExportManager.SwapBytes(BitConverter.GetBytes(CType(iTotalCDBSize, Int16)))
            offset += 2     'CDBData.CDBSize
            cdbSizeRaw.CopyTo(cdbHeaderRaw, offset)

            'calcolo il CDBData.CDBData
            ddbSizeRaw = ExportManager.SwapBytes(BitConverter.GetBytes(CType(iTotalDDBSize, Int16)))
            offset += 2      'CDBData
            ddbSizeRaw.CopyTo(cdbHeaderRaw, offset)

            'compilazione dell'array cdb fixed = cdbFixed(0)
            ReDim outputCDBRaw(iCDBSize - 1)
            cdbHeaderRaw.CopyTo(outputCDBRaw, 0)
            'compilazione dell'array degli objectItem 
            ReDim aryObjectItems(CType(appObj.Inputs.Count + appObj.Attributes.Count - 1, Integer))

            'put inputs in the array
            For Each inputItem As JALBERIO.FX.Objects.Input In CType(appObj, JALBERIO.FX.Objects.PLCObject).Inputs
                aryObjectItems(inputItem.FWInfo.Position - 1) = inputItem
            Next
            'put attributes in the array
            For Each att As JALBERIO.FX.Objects.Attribute In CType(appObj, JALBERIO.FX.Objects.PLCObject).Attributes
                'mettere i valori degli ingressi e uscite nel cdbfixed
                aryObjectItems(att.FWInfo.Position - 1) = att
                ' The counts are written into these attributes before the copy loop below, so
                ' their raw bytes carry the computed values.
                If att.Name = "NumInputs" Then
                    'se sono al numero di ingressi connessi setta il valore connesso
                    _setValue(att, numInputsByte)
                ElseIf att.Name = "NumOutputs" Then
                    _setValue(att, numOutputsByte)
                End If
            Next

            For Each item As JALBERIO.FX.Objects.ObjectItem In aryObjectItems
                Dim inputItem As JALBERIO.FX.Objects.Input
                If TypeOf item Is JALBERIO.FX.Objects.Input Then
                    inputItem = CType(item, JALBERIO.FX.Objects.Input)
                    ' Only inputs whose Index is below the counted input count are copied, and the
                    ' 7 skips the header.
                    If inputItem.Index < numInputsByte Then
                        inputItem.FWInfo.Raw.CopyTo(outputCDBRaw, 7 + inputItem.FWInfo.Offset)
                    End If
                ElseIf TypeOf item Is JALBERIO.FX.Objects.Attribute Then
                    Dim attr As JALBERIO.FX.Objects.Attribute = CType(item, JALBERIO.FX.Objects.Attribute)
                    ' Copied attributes are those whose name contains Num, and those containing
                    ' OffsetIn whose characters 9 and 10 form a number not above the input count;
                    ' OffsetIn03 is copied only with at least 3 counted inputs. AndAlso stops Mid
                    ' from being parsed for names without OffsetIn, and each copied attribute's
                    ' raw bytes are refreshed from its value first.
                    If (InStr(attr.Name, "Num") > 0) Or (InStr(attr.Name, "OffsetIn") > 0 AndAlso CType(Mid(attr.Name, 9, 2), Byte) <= numInputsByte) Then
                        inputRaw = Converter.ValueToRaw(attr, True)
                        inputRaw.CopyTo(attr.FWInfo.Raw, 0)
                        attr.FWInfo.Raw.CopyTo(outputCDBRaw, 7 + attr.FWInfo.Offset)
                    End If   'set reserve/pointer
                End If
            Next

            'create cdbRaw
            ReDim objCode(CType(iTotalCDBSize - 1, Integer))
            outputCDBRaw.CopyTo(objCode, 0)

            'mettere l'array generato degli ingressi via dopo gli ingressi e poi aggiungere alla fine il codice 
            Array.Copy(ExportManager.HexToByte(sObjCode), 0, objCode, outputCDBRaw.Length, iObjSize)

            Return objCode
        End Function

        Public Overrides Function ExportObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As String
            Return Nothing
        End Function

        Private Sub _setValue(ByVal att As JALBERIO.FX.Objects.Attribute, ByVal numItems As Byte)
            ' Only numeric attribute types receive the count, and any other type keeps its current
            ' value.
            If TypeOf att.Type Is NumericType Then
                att.Value = CType(att.Type, AbstractType).CreateValue(numItems)
            End If
        End Sub

        Private Function _calculateCDBSize(ByVal numInps As Byte) As Integer
            Return 7 + numInps * 3 + 2
        End Function
    End Class

End Namespace
