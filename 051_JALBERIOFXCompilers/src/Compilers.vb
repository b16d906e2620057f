' Turns LON profiles and macro objects into byte images. LONCompiler reads the NV and CP items of
' a LON profile and maps each one to the export index of its bound network item. It places these
' entries behind a header that holds a length, a checksum and two filler fields. The device
' capabilities choose between one-byte and two-byte entries. MacroObjectCompiler flattens a macro:
' it compiles each child with the compiler that matches the child's software ID, recurses into
' nested macros, and joins the results in child order.
Imports JALBERIO.Common.Network.N2
Imports JALBERIO.Common.Network.LON
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Utilities
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Profiles.N2
Imports JALBERIO.FX.Profiles.LON
Imports JALBERIO.FX.Profiles.BACnet
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Compilers
Imports JALBERIO.BACnet.Core
Imports JALBERIO.FX.Objects.Iom
Imports JALBERIO.FX.Objects.Gateway


Namespace JALBERIO.FX.Compilers
Public Class LONCompiler
    'DESCRIPTION: Compiles the standard device information in a byte array
    '             
    'DATE       : 4/6/2010
    '---------------------------------------------------
    Private Const LON_TABLE As String = "Cross reference table"
    ''' <summary>
    ''' Standard header size: two bytes of length, two of checksum, then one FF filler byte each for
    ''' NV and CP.
    ''' </summary>
    Private Const LON_HEADER_STANDARD As Integer = 6
    ''' <summary>
    ''' Extended header size: the same length and checksum words, but each filler is a two-byte FFFF
    ''' word.
    ''' </summary>
    Private Const LON_HEADER_EXTENDED As Integer = 8

    Private msDeviceName As String = ""

    Public Sub New(ByVal deviceName As String)
        msDeviceName = deviceName
    End Sub

    ''' <summary>
    ''' Returns Nothing when the profile has no LON capabilities. Otherwise MaxNVCount and
    ''' MaxCPCount from the capabilities fix the table size, not the number of items in the profile.
    ''' Any table type other than STANDARD gets the extended layout. The profile must be a
    ''' LONProfile or the cast throws.
    ''' </summary>
    Public Function CompileLONTable(ByVal profile As JALBERIO.Common.Network.LON.ILONProfile) As CDBApplicationTable
        Dim oLONFXProfile As LONProfile = CType(profile, LONProfile)
        Dim oLONDevCap As LONDeviceCaps = CType(oLONFXProfile.DeviceCapabilities, LONDeviceCaps)
        If Not oLONDevCap Is Nothing Then
            If oLONDevCap.CrossTableType = eCrossTable.STANDARD Then
                Return pCompileTableStandard(CType(profile, LONProfile), oLONDevCap.MaxCPCount, oLONDevCap.MaxNVCount)
            Else
                Return pCompileTableExtended(CType(profile, LONProfile), oLONDevCap.MaxCPCount, oLONDevCap.MaxNVCount)
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Builds one byte for each NV slot and each CP slot. Slots beyond the item lists, items with
    ''' no network item and export index -1 all become FF. Items are stored at their LONIndex rather
    ''' than at the loop position, so each LONIndex must be below the matching count. An export
    ''' index must be 0 to 255 or CByte throws.
    ''' </summary>
    Private Function pCompileTableStandard(ByVal profile As LONProfile, ByVal cpCount As Integer, ByVal nvCount As Integer) As CDBApplicationTable
        Dim aTable() As Byte = Nothing
        Dim aTableWord() As Byte = Nothing
        Dim aTableNV() As Byte = Nothing
        Dim aTableCP() As Byte = Nothing
        aTableWord = New Byte(1) {}
        Dim nChkSum As Integer
        Dim oNV As LONNetworkNV
        Dim oCP As LONNetworkCP
        Dim nLoop, nNVHi, nCPHi As Integer

        'DESCRIPTION: Creates the tables 
        If nvCount > 0 Then
            ReDim aTableNV(nvCount - 1)
        End If
        If cpCount > 0 Then
            ReDim aTableCP(cpCount - 1)
        End If

        For nLoop = 0 To nvCount - 1
            If nLoop <= profile.NVItems.Count - 1 Then
                oNV = CType(profile.NVItems(nLoop), LONNetworkNV)
                If Not oNV.NetworkItem Is Nothing Then
                    aTableNV(oNV.LONIndex) = If(oNV.NetworkItem.ExportIndex <> -1, CByte(oNV.NetworkItem.ExportIndex), CByte(&HFF))
                Else
                    aTableNV(oNV.LONIndex) = &HFF
                End If
            Else
                'DESCRIPTION: Information not available
                aTableNV(nLoop) = &HFF
            End If
        Next
        For nLoop = 0 To cpCount - 1
            If nLoop <= profile.CPItems.Count - 1 Then
                oCP = CType(profile.CPItems(nLoop), LONNetworkCP)
                If Not oCP.NetworkItem Is Nothing Then
                    aTableCP(oCP.LONIndex) = If(oCP.NetworkItem.ExportIndex <> -1, CByte(oCP.NetworkItem.ExportIndex), CByte(&HFF))
                Else
                    aTableCP(oCP.LONIndex) = &HFF
                End If
            Else
                'DESCRIPTION: Information not available
                aTableCP(nLoop) = &HFF
            End If
        Next
        ' The checksum covers only the entry bytes plus the two counts, not the header. Example: 2
        ' NVs with bytes 03 and FF and 1 CP with FF give 2+1+3+255+255 = 516, formatted as 0204.
        nChkSum = pCalculateCheckSum(nvCount, cpCount, aTableNV, aTableCP)

        ' Total size is the header plus one byte per slot; for 2 NVs and 1 CP that is 9 bytes, and
        ' the length word at offsets 0-1 is built from 0009.
        ReDim aTable(LON_HEADER_STANDARD + nvCount + cpCount - 1)
        'DESCRIPTION: Lenght
        aTableWord = BaseConverter.HexToByte(String.Format("{0:X4}", LON_HEADER_STANDARD + nvCount + cpCount))
        aTableWord.CopyTo(aTable, 0)
        'DESCRIPTION: CheckSum
        aTableWord = BaseConverter.HexToByte(String.Format("{0:X4}", nChkSum))
        aTableWord.CopyTo(aTable, 2)
        'DESCRIPTION: First NV High
        ReDim aTableWord(1)
        ' Offsets 4 and 5 are fixed FF fillers placed ahead of the entries.
        aTableWord = BaseConverter.HexToByte("FF")
        aTableWord.CopyTo(aTable, 4)
        'DESCRIPTION: First CP High
        aTableWord = BaseConverter.HexToByte("FF")
        aTableWord.CopyTo(aTable, 5)
        'DESCRIPTION: Binding NV
        For nNVHi = 0 To nvCount - 1
            aTableWord = BaseConverter.HexToByte(String.Format("{0:X2}", aTableNV(nNVHi)))
            aTableWord.CopyTo(aTable, LON_HEADER_STANDARD + nNVHi)
        Next
        'DESCRIPTION: Binding CP
        For nCPHi = 0 To cpCount - 1
            aTableWord = BaseConverter.HexToByte(String.Format("{0:X2}", aTableCP(nCPHi)))
            aTableWord.CopyTo(aTable, LON_HEADER_STANDARD + nvCount + nCPHi)
        Next
        'DESCRIPTION: Create CDBApplicationTable
        Return New CDBApplicationTable(aTable, eProfileType.NONE, LON_TABLE, eCDBApplicationTable.LONCrossTable)
    End Function

    ''' <summary>
    ''' Same flow as the standard layout, but each slot is a two-byte word built from the export
    ''' index as four hex digits, with FFFF for an unbound or missing item. Entries are placed by
    ''' loop position, not by LONIndex, so the order of the profile's items sets the slot order.
    ''' </summary>
    Private Function pCompileTableExtended(ByVal profile As LONProfile, ByVal cpCount As Integer, ByVal nvCount As Integer) As CDBApplicationTable
        Dim aTable() As Byte = Nothing
        Dim aTableWord() As Byte = Nothing
        Dim aTableNV() As Byte = Nothing
        Dim aTableCP() As Byte = Nothing
        aTableWord = New Byte(1) {}
        Dim nChkSum As Integer
        Dim oNV As ILONNetworkNV
        Dim oCP As ILONNetworkCP
        Dim nLoop, nNVHi, nCPHi As Integer

        'DESCRIPTION: Creates the tables 
        If nvCount > 0 Then
            ' Two bytes per slot; a zero count leaves the array Nothing, as in the standard
            ' layout.
            ReDim aTableNV(nvCount * 2 - 1)
        End If
        If cpCount > 0 Then
            ReDim aTableCP(cpCount * 2 - 1)
        End If

        For nLoop = 0 To nvCount - 1
            If nLoop <= profile.NVItems.Count - 1 Then
                oNV = profile.NVItems(nLoop)
                If Not oNV.NetworkItem Is Nothing Then
                    If oNV.NetworkItem.ExportIndex <> -1 Then
                        aTableWord = BaseConverter.HexToByte(String.Format("{0:X4}", oNV.NetworkItem.ExportIndex))
                    Else
                        aTableWord = BaseConverter.HexToByte("FFFF")
                    End If
                Else
                    aTableWord = BaseConverter.HexToByte("FFFF")
                End If
            Else
                'DESCRIPTION: Information not available
                aTableWord = BaseConverter.HexToByte("FFFF")
            End If
            aTableWord.CopyTo(aTableNV, nLoop * 2)
        Next
        For nLoop = 0 To cpCount - 1
            If nLoop <= profile.CPItems.Count - 1 Then
                oCP = profile.CPItems(nLoop)
                If Not oCP.NetworkItem Is Nothing Then
                    If oCP.NetworkItem.ExportIndex <> -1 Then
                        aTableWord = BaseConverter.HexToByte(String.Format("{0:X4}", oCP.NetworkItem.ExportIndex))
                    Else
                        aTableWord = BaseConverter.HexToByte("FFFF")
                    End If
                Else
                    aTableWord = BaseConverter.HexToByte("FFFF")
                End If
            Else
                'DESCRIPTION: Information not available
                aTableWord = BaseConverter.HexToByte("FFFF")
            End If
            aTableWord.CopyTo(aTableCP, nLoop * 2)
        Next
        ' Each count is added once, while every byte of each word is summed separately. Example:
        ' one NV with export index 0102 and no CPs gives 1 + 0 + 01 + 02 = 4.
        nChkSum = pCalculateCheckSum(nvCount, cpCount, aTableNV, aTableCP)

        ' Eight header bytes plus two per slot; for that single NV the table is 10 bytes: length
        ' 000A, checksum 0004, then FFFF, FFFF and the entry 0102.
        ReDim aTable(LON_HEADER_EXTENDED + nvCount * 2 + cpCount * 2 - 1)
        'DESCRIPTION: Lenght
        aTableWord = BaseConverter.HexToByte(String.Format("{0:X4}", LON_HEADER_EXTENDED + nvCount * 2 + cpCount * 2))
        aTableWord.CopyTo(aTable, 0)
        'DESCRIPTION: CheckSum
        aTableWord = BaseConverter.HexToByte(String.Format("{0:X4}", nChkSum))
        aTableWord.CopyTo(aTable, 2)
        'DESCRIPTION: First NV High         
        aTableWord = BaseConverter.HexToByte("FFFF")
        aTableWord.CopyTo(aTable, 4)
        'DESCRIPTION: First CP High
        aTableWord = BaseConverter.HexToByte("FFFF")
        aTableWord.CopyTo(aTable, 6)
        'DESCRIPTION: Binding NV
        For nNVHi = 0 To nvCount * 2 - 1
            aTableWord = BaseConverter.HexToByte(String.Format("{0:X2}", aTableNV(nNVHi)))
            aTableWord.CopyTo(aTable, LON_HEADER_EXTENDED + nNVHi)
        Next
        'DESCRIPTION: Binding CP
        For nCPHi = 0 To cpCount * 2 - 1
            aTableWord = BaseConverter.HexToByte(String.Format("{0:X2}", aTableCP(nCPHi)))
            aTableWord.CopyTo(aTable, LON_HEADER_EXTENDED + nvCount * 2 + nCPHi)
        Next
        'DESCRIPTION: Create CDBApplicationTable
        Return New CDBApplicationTable(aTable, eProfileType.NONE, LON_TABLE, eCDBApplicationTable.LONCrossTable)
    End Function

    ''' <summary>
    ''' Takes the entry arrays, so one routine serves both layouts. Reducing modulo 65536 after
    ''' every addition keeps the running value within 16 bits. A Nothing or empty array adds
    ''' nothing.
    ''' </summary>
    Private Function pCalculateCheckSum(ByVal nvCount As Integer, ByVal cpCount As Integer, ByVal aItemNV() As Byte, ByVal aItemCP() As Byte) As Integer
        Dim nCheckSum As Integer
        Dim nLoop As Integer

        'DESCRIPTION:   32-bit checksum on the values in network variable export indexes 
        '               + connection property export indexes 
        '               and saves the checksum as a 16-bit value.  
        '               This checksum is used by WorkPLACE BACnet to ensure that the cross-reference table is valid for
        '               the currently running application program. 

        nCheckSum = nvCount Mod 65536
        'DESCRIPTION: sum of NVs + CPs
        nCheckSum = nCheckSum + cpCount
        nCheckSum = nCheckSum Mod 65536
        If aItemNV IsNot Nothing AndAlso aItemNV.Length > 0 Then
            For nLoop = 0 To aItemNV.Length - 1
                nCheckSum = nCheckSum + aItemNV(nLoop)
                nCheckSum = nCheckSum Mod 65536
            Next
        End If
        If aItemCP IsNot Nothing AndAlso aItemCP.Length > 0 Then
            For nLoop = 0 To aItemCP.Length - 1
                nCheckSum = nCheckSum + aItemCP(nLoop)
                nCheckSum = nCheckSum Mod 65536
            Next
        End If
        'DESCRIPTION:Calculate chksum and return results
        Return nCheckSum
    End Function

End Class

''' <summary>
''' Compiles a macro as the plain concatenation of its children's compiled bytes, with no header or
''' count of its own.
''' </summary>
Public Class MacroObjectCompiler
    Inherits ObjectCompiler

    ''' <summary>
    ''' Returns an empty array, not Nothing, when the macro has no child collection or no children.
    ''' Each child is appended by allocating a larger array and copying the old bytes, then the new
    ''' ones. Children of 4 and 6 bytes give 10 bytes, with the second child starting at offset 4.
    ''' The object must be a MacroObject or the cast throws.
    ''' </summary>
    Public Overrides Function CompileObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As Byte()
        Dim sbData As Byte() = Nothing
        Dim sbTmpData As Byte() = Nothing
        Dim sbTmpData2 As Byte() = Nothing

        sbData = New Byte() {}

        Dim macroObj As JALBERIO.FX.Objects.MacroObject = CType(appObj, JALBERIO.FX.Objects.MacroObject)

        If (Not macroObj.AppObjects Is Nothing) Then
            For Each obj As JALBERIO.FX.Objects.AppObject In macroObj.AppObjects
                sbTmpData = _compileMacroObject(obj)
                Dim iCurSbDataLen As Integer = sbData.Length
                sbTmpData2 = sbData
                ReDim sbData(iCurSbDataLen + sbTmpData.Length - 1)
                sbTmpData2.CopyTo(sbData, 0)
                sbTmpData.CopyTo(sbData, iCurSbDataLen)
            Next
        End If

        Return sbData
    End Function


    'DESCRIPTION: Not implemented
    'DATE       : 06/03/2012
    '---------------------------------------------------
    Public Overrides Function ExportObject(ByVal appObj As JALBERIO.FX.Objects.AppObject) As String
        Return Nothing
    End Function

    ''' <summary>
    ''' Chooses the compiler by software ID. A nested macro gets a new MacroObjectCompiler, so
    ''' compiling recurses through macro trees. Any ID that matches no case falls back to the native
    ''' compiler.
    ''' </summary>
    Private Function _compileMacroObject(ByVal obj As JALBERIO.FX.Objects.AppObject) As Byte()
        Dim objCompiler As ObjectCompiler = Nothing
        Dim compiledObj As Byte() = Nothing

        Select Case obj.SwID
            Case SW_ID_OBJ_XT_XP
                objCompiler = New XTXPObjectCompiler
            Case SW_ID_OBJ_PLC
                objCompiler = New PLCObjectCompiler
            Case SW_ID_OBJ_MACRO
                objCompiler = New MacroObjectCompiler
            Case Else
                objCompiler = New NativeObjectCompiler
        End Select

        compiledObj = objCompiler.CompileObject(obj)

        Return compiledObj
    End Function    'END: _compileMacroObject



End Class
End Namespace
