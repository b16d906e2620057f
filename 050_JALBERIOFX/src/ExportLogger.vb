' Turns hex-string exports, with two characters per byte, into labelled plain-text dumps written
' through StreamWriter files. The three entry points open a file, print the raw export, and then
' cut it into headers, pointer lists, descriptors and tables. Each slice goes to a section writer
' that prints its fixed-width fields beside their labels. Pointers read from the export are byte
' offsets, so each becomes a 1-based Mid position as offset*2+1 before slicing. On the distributed
' path, createDescriptorsLogger must run first, because it fills three shared fields that later
' locate the control application area.
Namespace JALBERIO.FX
  ''' <summary>
  ''' Every member is Shared, so the class is used without instances, and the three Shared fields
  ''' hold one set of state for the whole process.
  ''' </summary>
  Public Class ExportLogger

#Region "Constant definitions"

#Region "File related constants"

    ' *****************************************************************************************
    '   File related constants
    ' *****************************************************************************************
    Const LOGGER_ID As String = "_Simul"
    Const LOGGER_NVs_ID As String = "_NVs_Table_Simul"
    ''' <summary>
    ''' The entry points append this after LOGGER_ID, and pCreateLogger appends it alone, in place
    ''' of the input file's extension.
    ''' </summary>
    Const LOGGER_EXTENSION As String = ".txt"

    Const BYTE_LENGTH As Integer = 2

    ''' <summary>
    ''' This prefix makes Val parse a slice as hexadecimal; for example, "&amp;H" &amp; "1A" gives
    ''' 26. Every offset, count and size in this class is read this way.
    ''' </summary>
    Const HEX_FORM As String = "&H"

#End Region

#Region "File and table names constants"

    ' *****************************************************************************************
    '   File and table names constants
    ' *****************************************************************************************
    Const HEADER_STAND_ALONE_LABEL As String = "HEADER OF CDB"
    Const HEADER_DISTRIBUTED_LABEL As String = "HEADER OF DISTRIBUTED FILE"
    Const POINTERS_LABEL As String = "POINTER TO TABLES"

    ''' <summary>
    ''' The number in brackets in each label is the field's width in bytes, and it matches the
    ''' length constant used to cut that field.
    ''' </summary>
    Const CHECKSUM_LABEL As String = "CHECKSUM (2) : "
    Const CLASS_ID_LABEL As String = "CLASS_ID (2) : "
    Const CUSTOMER_ID_LABEL As String = "CUSTOMER_ID (2) : "
    Const APPLICATION_ID_LABEL As String = "APPLICATION_ID (4) : "
    Const PROFILE_ID_LABEL As String = "PROFILE_ID (8) : "

    Const CDB_SIZE_LABEL As String = "CDB SIZE (2) : "
    Const SIZE_LOW_LABEL As String = "SIZE LOW (2) : "
    Const DISTRIBUTED_FIX_ID_LABEL As String = "DISTRIBUTED FIX ID (1) : "
    Const NUM_OF_DESCRIPTORS_LABEL As String = "NUM OF DESCRIPTORS (1) : "
    Const SIZE_HIGH_LABEL As String = "SIZE HIGH (2) : "

    Const PNTR_OBJS_LABEL As String = "OBJECT TABLE (2) : "
    Const PNTR_NV_LABEL As String = "NV DEF. TABLE (2) : "
    Const PNTR_CP_LABEL As String = "CP DEF. TABLE (2) : "
    Const PNTR_N2_LABEL As String = "N2 TABLE (2) : "
    Const PNTR_LON_LABEL As String = "LON TABLE (2) : "
    Const PNTR_CP_VALS_LABEL As String = "CP VALUES TABLE (2) : "
    Const PNTR_NV_VALS_LABEL As String = "NV VALUES TABLE (2) : "

    Const PNTR_GLOBALREF_LABEL As String = "REF GLOBAL REF TABLE (4) : "
    Const PNTR_N2_DIST_LABEL As String = "N2 TABLE (4) : "
    Const PNTR_LON_DIST_LABEL As String = "LON TABLE (4) : "
    Const PNTR_ARRAY_STRUCT_LABEL As String = "ARRAY STRUCTURE TABLE (4) : "

    Const NV_DEF_TABLE_LABEL As String = "NV DEFINITION TABLE"
    Const NV_VERSION_LABEL As String = "VERSION (1) : "
    Const NV_NUMBER_LABEL As String = "NUMBER OF NV (1) : "
    Const NV_BLOCK_DESC_LABEL As String = "NV BLOCK DESCRIPTOR (6) : "

    Const CP_DEF_TABLE_LABEL As String = "CP DEFINITION TABLE"
    Const CP_VERSION_LABEL As String = "VERSION (1) : "
    Const CP_NUMBER_LABEL As String = "NUMBER OF CP (1) : "
    Const CP_BLOCK_DESC_LABEL As String = "CP BLOCK DESCRIPTOR (4) : "

    Const CP_VALS_TABLE_LABEL As String = "CP VALUES TABLE"
    Const CP_VAL_LABEL As String = "CP "

    Const OBJS_TABLE_LABEL As String = "OBJECTS TABLE"
    Const OBJS_SIZE_LABEL As String = "SIZE (2) : "
    Const OBJS_NUMBER_LABEL As String = "NUMBER OF OBJECTS (1) : "
    Const OBJS_VERSION_LABEL As String = "VERSION (1) : "
    Const OBJS_CONFIGURATION_LABEL As String = "OBJECTS CONFIGURATION"

    Const DESC_TABLE_LABEL As String = "DESCRIPTORS TABLE"
    Const DESC_ID_LABEL As String = "ID : "
    Const DESC_ADD_LABLE As String = "ADDRESS : "
    Const DESC_AREA_OFFSET_LABLE As String = "AREA OFFSET : "
    Const DESC_AREA_DIM_LABLE As String = "AREA DIMENSION : "

    Const DEV_ADR_TAB_LABLE As String = "DEVICE ADDRESS TABLE (32): "
    Const N2_TAB_LABLE As String = "N2 TABLE"
    Const LON_TAB_LABLE As String = "LON TABLE"
    Const ARRAY_STRUCT_LABEL As String = "ARRAY STRUCTURE TABLE"

    Const TRANSLATION_TABLE_LABLE As String = "TRANSLATION TABLE"

#End Region

#Region "Length constants"

    ' *****************************************************************************************
    '   Length constants
    ' *****************************************************************************************
    Const HEADER_OF_CDB_LENGTH As Integer = 20
    ''' <summary>
    ''' Widths are in bytes. The export holds two hex characters per byte, so every slice doubles
    ''' them; the 24-byte distributed header, for example, is 48 characters.
    ''' </summary>
    Const HEADER_OF_DIST_LENGTH As Integer = 24
    ''' <summary>
    ''' Seven 2-byte pointers, so 7*2 = 14 bytes.
    ''' </summary>
    Const POINTERS_LIST As Integer = 14
    ''' <summary>
    ''' Four 4-byte pointers, read in the order global reference, N2, LON, array structure.
    ''' </summary>
    Const PNTR_DIST_LIST As Integer = 16

    Const CHECKSUM_LENGTH As Integer = 2
    Const CLASS_ID_LENGTH As Integer = 2
    Const CUSTOMER_ID_LENGTH As Integer = 2
    Const APPLICATION_ID_LENGTH As Integer = 4
    Const PROFILE_ID_LENGTH As Integer = 8

    Const CDB_SIZE As Integer = 2
    Const SIZE_LOW_LENGTH As Integer = 2
    Const DISTRIBUTED_FIX_ID_LENGTH As Integer = 1
    Const NUM_OF_DESCRIPTORS_LENGTH As Integer = 1
    Const SIZE_HIGH_LENGTH As Integer = 2

    Const PNTR_OBJS_TABLE As Integer = 2
    Const PNTR_NV_DEF_TABLE As Integer = 2
    Const PNTR_CP_DEF_TABLE As Integer = 2
    Const PNTR_N2_TABLE As Integer = 2
    Const PNTR_LON_TABLE As Integer = 2
    Const PNTR_CP_VALUES_TABLE As Integer = 2
    Const PNTR_NV_VALUES_TABLE As Integer = 2

    Const PNTR_N2_DIST_TABLE As Integer = 4
    Const PNTR_LON_DIST_TABLE As Integer = 4
    Const PNTR_GLOBALREF_DIST_TABLE As Integer = 4
    Const PNTR_ARRAYSTRUCT_DIST_TABLE As Integer = 4

    Const DEV_ADR_LEN As Integer = 32
    ''' <summary>
    ''' One descriptor is a 1-byte ID, a 1-byte address, a 4-byte area offset and a 4-byte area
    ''' dimension, so 1+1+4+4 = 10 bytes.
    ''' </summary>
    Const DESCRIPTOR_LEN As Integer = 10
    Const DESC_ID As Integer = 1
    Const DESC_ADR As Integer = 1
    Const DESC_PNTR_AREA As Integer = 4
    Const DESC_DIM_AREA As Integer = 4

    Const NV_VERSION_LENGTH As Integer = 1
    Const NV_NUMBER_LENGTH As Integer = 1
    Const NV_BLOCK_DESC_LENGTH As Integer = 6

    Const CP_VERSION_LENGTH As Integer = 1
    Const CP_NUMBER_LENGTH As Integer = 1
    Const CP_BLOCK_DESC_LENGTH As Integer = 4

    Const OBJS_TABLE_SIZE As Integer = 2
    Const NUM_OF_OBJS As Integer = 1
    Const OBJS_VERSION As Integer = 1

#End Region

#End Region

#Region "Private Declarations" 

    ''' <summary>
    ''' createDescriptorsLogger fills these fields, and CreateDistributedApplLogger reads them
    ''' afterwards to find and repeat the control application area. Because they are Shared, they
    ''' keep the last run's values for the whole process.
    ''' </summary>
    Private Shared iNDevice As Integer
    Private Shared iControlAreaStart As Integer
    Private Shared iControlAreaDim As Integer

#End Region

#Region "Public Shared Functions" 

    ''' <summary>
    ''' Writes the full dump of a distributed export to the input name without its extension plus
    ''' _Simul.txt. The header, pointers and device address table are cut back to back, and the
    ''' descriptors follow them. Pointers then locate the translation, N2 and LON tables. Finally,
    ''' the control application area found by the descriptors is dumped once per device descriptor.
    ''' </summary>
    Public Shared Sub CreateDistributedApplLogger(ByVal export As String, ByVal filename As String)

      Dim iStart As Integer
      Dim oFI As IO.FileInfo
      Dim iNum As Integer
      Dim iTran As Integer
      Dim iN2Table As Integer
      Dim iLON As Integer
      Dim iArrStruct As Integer
      Dim iIndex As Integer

      Dim sHeader As String = Nothing
      Dim sPointers As String = Nothing
      Dim sDevTable As String = Nothing
      Dim sDescritors As String = Nothing
      Dim sTranlation As String = Nothing
      Dim sN2Table As String = Nothing
      Dim sLonTable As String = Nothing
      Dim sArrStruct As String = Nothing
      Dim sControlApplArea As String = Nothing

      Dim oLOGGER As IO.StreamWriter
      Dim sNewFileName As String

      iStart = 1

      oFI = New IO.FileInfo(filename)
      ' LSet keeps the leftmost characters, which drops the extension; data.bin becomes data, and
      ' the writer then targets data_Simul.txt. A StreamWriter opened on a path alone overwrites
      ' any existing file.
      sNewFileName = LSet(oFI.FullName, oFI.FullName.Length - oFI.Extension.Length)
      oLOGGER = New IO.StreamWriter(String.Format("{0}{1}{2}", sNewFileName, LOGGER_ID, LOGGER_EXTENSION))

      With oLOGGER
        .WriteLine("DISTRIBUTE APPLICATION EXPORT")
        .WriteLine()
        .WriteLine(export)
      End With

      'Create Distributed Header In Logger
      sHeader = Mid(export, iStart, HEADER_OF_DIST_LENGTH * 2)
      CreateDistributedHeaderLogger(sHeader, oLOGGER)
      ' iStart is a 1-based Mid position that advances in characters. It is 49 after the header,
      ' 81 after the pointers and 145 after the device address table.
      iStart += HEADER_OF_DIST_LENGTH * 2

      'Create Distributed Pointers In Logger
      sPointers = Mid(export, iStart, PNTR_DIST_LIST * 2)
      createDistribuitedPointersLogger(sPointers, oLOGGER)
      iStart += PNTR_DIST_LIST * 2

      'Create Device Address Table In Logger
      sDevTable = Mid(export, iStart, DEV_ADR_LEN * 2)
      ' The device address table is printed raw, and its fixed 64 characters only move iStart
      ' forward.
      createDevAdrTableLogger(sDevTable, oLOGGER)
      iStart += DEV_ADR_LEN * 2

      'Create Descritptors Table In Logger
      iNum = Val(HEX_FORM & Mid(sHeader, (HEADER_OF_DIST_LENGTH - 3) * 2 + 1, 2))

      ' iNum comes from header byte 21, characters 43-44, which is the NUM OF DESCRIPTORS field.
      ' Each descriptor is 20 characters, so a count of "03" slices 60 characters.
      sDescritors = Mid(export, iStart, DESCRIPTOR_LEN * 2 * iNum)
      ' This call must come before the control area is sliced below, because it resets and refills
      ' iNDevice, iControlAreaStart and iControlAreaDim.
      createDescriptorsLogger(sDescritors, oLOGGER, iNum)
      ' Restarts the position at 1 to walk sPointers, whose four 8-character fields are read as
      ' hex byte offsets.
      iStart = 1

      ' Pointer values are byte offsets into the export, and offset*2+1 below turns them into Mid
      ' positions; for example, &H40 = 64 becomes character 129.
      iTran = Val(HEX_FORM & Mid(sPointers, iStart, 2 * PNTR_GLOBALREF_DIST_TABLE))
      iStart += 2 * PNTR_GLOBALREF_DIST_TABLE

      iN2Table = Val(HEX_FORM & Mid(sPointers, iStart, 2 * PNTR_N2_DIST_TABLE))
      iStart += 2 * PNTR_N2_DIST_TABLE

      iLON = Val(HEX_FORM & Mid(sPointers, iStart, 2 * PNTR_LON_DIST_TABLE))
      iStart += 2 * PNTR_LON_DIST_TABLE

      ' The fourth pointer starts the array-structure table and so also closes the LON table.
      iArrStruct = Val(HEX_FORM & Mid(sPointers, iStart, 2 * PNTR_ARRAYSTRUCT_DIST_TABLE))


      ' Each table ends where the next pointer begins, so the pointers must rise in the order
      ' global reference, N2, LON, array structure. A smaller later pointer gives a negative
      ' length, and Mid throws.
      sTranlation = Mid(export, iTran * 2 + 1, (iN2Table - iTran) * 2)
      createTranlationTableLogger(sTranlation, oLOGGER)

      sN2Table = Mid(export, iN2Table * 2 + 1, (iLON - iN2Table) * 2)
      CreateN2Table(sN2Table, oLOGGER)

      sLonTable = Mid(export, iLON * 2 + 1, (iArrStruct - iLON) * 2)
      CreateLONTable(sLonTable, oLOGGER)

      ''*****************************************************************************
      ''Create dist. file of applications
      ''*****************************************************************************

      iStart = 149
      ' The array-structure slice ends at the hex value read from 8 characters at character 149 of
      ' the descriptors string.
      sArrStruct = Mid(export, iArrStruct * 2 + 1, (Val(HEX_FORM & Mid(sDescritors, iStart, 2 * DESC_PNTR_AREA)) - iArrStruct) * 2)

      ' iControlAreaStart holds the area offset of the last descriptor read, and iControlAreaDim
      ' holds the sum of all descriptor dimensions, both in bytes.
      sControlApplArea = Mid(export, iControlAreaStart * 2 + 1, iControlAreaDim * 2)

      ' Runs once per descriptor whose ID was "20", and each pass dumps this same slice. With no
      ' such descriptor, nothing is written here.
      For iIndex = 0 To iNDevice - 1
        _createControlAppAreaLogger(sControlApplArea, oLOGGER)
      Next

      oLOGGER.WriteLine("Other areas")
      ' Everything after the end of the control area, up to the end of the export, is printed raw.
      oLOGGER.WriteLine(Mid(export, (iControlAreaStart + iControlAreaDim) * 2 + 1))

      oLOGGER.Close()


    End Sub

    ''' <summary>
    ''' Dumps a single-application export, treating the whole string as one control application
    ''' area, to the _Simul.txt file. The Finally closes the file even when parsing throws.
    ''' </summary>
    Public Shared Sub CreateStandAloneApplLogger(ByVal export As String, ByVal filename As String)

      Dim oFI As New IO.FileInfo(filename)
      Dim sNewFileName As String = LSet(oFI.FullName, oFI.FullName.Length - oFI.Extension.Length)

      Dim oLOGGER As IO.StreamWriter

      oLOGGER = New IO.StreamWriter(String.Format("{0}{1}{2}", sNewFileName, LOGGER_ID, LOGGER_EXTENSION))

      Try
        With oLOGGER
          .WriteLine("SINGLE APPLICATION EXPORT")
          .WriteLine()
          .WriteLine(export)
        End With

        '*****************************************************************************
        'Create signle appl. file
        '*****************************************************************************
        _createControlAppAreaLogger(export, oLOGGER)
      Finally
        oLOGGER.Close()
      End Try

    End Sub

    ''' <summary>
    ''' Dumps an export made only of object records, passing the whole string to pSplitObjsConfig
    ''' with no table header in front.
    ''' </summary>
    Public Shared Sub CreateSingleObjectLogger(ByVal objectExport As String, ByVal filename As String)

      Dim oFI As New IO.FileInfo(filename)
      Dim sNewFileName As String = LSet(oFI.FullName, oFI.FullName.Length - oFI.Extension.Length)

      Dim oLOGGER As IO.StreamWriter

      oLOGGER = New IO.StreamWriter(String.Format("{0}{1}{2}", sNewFileName, LOGGER_ID, LOGGER_EXTENSION))

      oLOGGER.WriteLine("OBJECT EXPORT")
      oLOGGER.WriteLine()
      oLOGGER.WriteLine(objectExport)

      pSplitObjsConfig(objectExport, oLOGGER)

      oLOGGER.Close()

    End Sub

    ''' <summary>
    ''' Filename overloads like this one write to the input name plus .txt through pCreateLogger,
    ''' not to the _Simul file, and close it once the writer overload returns.
    ''' </summary>
    Public Shared Sub CreateDistributedHeaderLogger(ByVal expHeader As String, ByVal filename As String)

      Dim oLOGGER As IO.StreamWriter = pCreateLogger(filename)

      CreateDistributedHeaderLogger(expHeader, oLOGGER)

      oLOGGER.Close()
    End Sub
    ''' <summary>
    ''' Prints the 24-byte distributed header field by field. iStart advances by each field's width
    ''' in characters, so the fields follow one another with no gaps.
    ''' </summary>
    Public Shared Sub CreateDistributedHeaderLogger(ByVal expHeader As String, ByVal logger As System.IO.StreamWriter)

      Dim iStart As Integer = 1

      With logger
        .WriteLine()
        .WriteLine(HEADER_DISTRIBUTED_LABEL)
        .WriteLine()
        .WriteLine(expHeader)

        ' RSet to a width shorter than the header keeps its first four characters, so the checksum
        ' is the header's first two bytes.
        .WriteLine(String.Format("{0}{1}", CHECKSUM_LABEL, RSet(expHeader, CHECKSUM_LENGTH * 2)))
        iStart += CHECKSUM_LENGTH * 2


        .WriteLine(String.Format("{0}{1}", SIZE_LOW_LABEL, Mid(expHeader, iStart, SIZE_LOW_LENGTH * 2)))
        iStart += SIZE_LOW_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", CLASS_ID_LABEL, Mid(expHeader, iStart, CLASS_ID_LENGTH * 2)))
        iStart += CLASS_ID_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", CUSTOMER_ID_LABEL, Mid(expHeader, iStart, CUSTOMER_ID_LENGTH * 2)))
        iStart += CUSTOMER_ID_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", APPLICATION_ID_LABEL, Mid(expHeader, iStart, APPLICATION_ID_LENGTH * 2)))
        iStart += APPLICATION_ID_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", PROFILE_ID_LABEL, Mid(expHeader, iStart, PROFILE_ID_LENGTH * 2)))
        iStart += PROFILE_ID_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", DISTRIBUTED_FIX_ID_LABEL, Mid(expHeader, iStart, DISTRIBUTED_FIX_ID_LENGTH * 2)))
        iStart += DISTRIBUTED_FIX_ID_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", NUM_OF_DESCRIPTORS_LABEL, Mid(expHeader, iStart, NUM_OF_DESCRIPTORS_LENGTH * 2)))
        iStart += NUM_OF_DESCRIPTORS_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", SIZE_HIGH_LABEL, Mid(expHeader, iStart, SIZE_HIGH_LENGTH * 2)))
        iStart += SIZE_HIGH_LENGTH * 2

        .WriteLine()

      End With

    End Sub
    Public Shared Sub CreateStandAloneHeaderLogger(ByVal expHeader As String, ByVal filename As String)

      Dim oLOGGER As IO.StreamWriter = pCreateLogger(filename)

      CreateStandAloneHeaderLogger(expHeader, oLOGGER)

      oLOGGER.Close()

    End Sub
    ''' <summary>
    ''' Prints the 20-byte stand-alone header. Unlike the distributed header, it has a CDB size
    ''' where the low size would be, and no fix ID, descriptor count or high size.
    ''' </summary>
    Public Shared Sub CreateStandAloneHeaderLogger(ByVal expHeader As String, ByVal logger As System.IO.StreamWriter)

      Dim iStart As Integer = 1

      With logger
        .WriteLine()
        .WriteLine(HEADER_STAND_ALONE_LABEL)
        .WriteLine()
        .WriteLine(expHeader)

        .WriteLine(String.Format("{0}{1}", CHECKSUM_LABEL, RSet(expHeader, CHECKSUM_LENGTH * 2)))
        iStart += CHECKSUM_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", CDB_SIZE_LABEL, Mid(expHeader, iStart, CDB_SIZE * 2)))
        iStart += CDB_SIZE * 2

        .WriteLine(String.Format("{0}{1}", CLASS_ID_LABEL, Mid(expHeader, iStart, CLASS_ID_LENGTH * 2)))
        iStart += CLASS_ID_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", CUSTOMER_ID_LABEL, Mid(expHeader, iStart, CUSTOMER_ID_LENGTH * 2)))
        iStart += CUSTOMER_ID_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", APPLICATION_ID_LABEL, Mid(expHeader, iStart, APPLICATION_ID_LENGTH * 2)))
        iStart += APPLICATION_ID_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", PROFILE_ID_LABEL, Mid(expHeader, iStart, PROFILE_ID_LENGTH * 2)))
        iStart += PROFILE_ID_LENGTH * 2

        .WriteLine()

      End With

    End Sub
    Public Shared Sub CreatePointersLogger(ByVal expPointers As String, ByVal filename As String)

      Dim oLOGGER As IO.StreamWriter = pCreateLogger(filename)

      CreatePointersLogger(expPointers, oLOGGER)

      oLOGGER.Close()
    End Sub
    ''' <summary>
    ''' Prints the seven 2-byte pointers of a control area in their stored order: objects, NV
    ''' definitions, CP definitions, N2, LON, CP values, NV values. _createControlAppAreaLogger
    ''' reads them in this same order.
    ''' </summary>
    Public Shared Sub CreatePointersLogger(ByVal expPointers As String, ByVal logger As System.IO.StreamWriter)

      Dim iStart As Integer = 1

      With logger
        .WriteLine()
        .WriteLine(POINTERS_LABEL)
        .WriteLine()
        .WriteLine(expPointers)

        .WriteLine(String.Format("{0}{1}", PNTR_OBJS_LABEL, Mid(expPointers, iStart, PNTR_OBJS_TABLE * 2)))
        iStart += PNTR_OBJS_TABLE * 2

        .WriteLine(String.Format("{0}{1}", PNTR_NV_LABEL, Mid(expPointers, iStart, PNTR_NV_DEF_TABLE * 2)))
        iStart += PNTR_NV_DEF_TABLE * 2

        .WriteLine(String.Format("{0}{1}", PNTR_CP_LABEL, Mid(expPointers, iStart, PNTR_CP_DEF_TABLE * 2)))
        iStart += PNTR_CP_DEF_TABLE * 2

        .WriteLine(String.Format("{0}{1}", PNTR_N2_LABEL, Mid(expPointers, iStart, PNTR_N2_TABLE * 2)))
        iStart += PNTR_N2_TABLE * 2

        .WriteLine(String.Format("{0}{1}", PNTR_LON_LABEL, Mid(expPointers, iStart, PNTR_LON_TABLE * 2)))
        iStart += PNTR_LON_TABLE * 2

        .WriteLine(String.Format("{0}{1}", PNTR_CP_VALS_LABEL, Mid(expPointers, iStart, PNTR_CP_VALUES_TABLE * 2)))
        iStart += PNTR_CP_VALUES_TABLE * 2

        .WriteLine(String.Format("{0}{1}", PNTR_NV_VALS_LABEL, Mid(expPointers, iStart, PNTR_NV_VALUES_TABLE * 2)))
        iStart += PNTR_NV_VALUES_TABLE * 2

        .WriteLine()

      End With

    End Sub

    ''' <summary>
    ''' Prints the four 4-byte pointers of a distributed export. CreateDistributedApplLogger parses
    ''' the same fields again on its own to slice the tables.
    ''' </summary>
    Public Shared Sub createDistribuitedPointersLogger(ByVal expPointers As String, ByVal logger As System.IO.StreamWriter)
      Dim iStart = 1
      Dim oLogger As IO.StreamWriter = logger

      With oLogger
        .WriteLine()
        .WriteLine(POINTERS_LABEL)
        .WriteLine()
        .WriteLine(expPointers)

        .WriteLine(String.Format("{0}{1}", PNTR_GLOBALREF_LABEL, Mid(expPointers, iStart, PNTR_GLOBALREF_DIST_TABLE * 2)))
        iStart += PNTR_GLOBALREF_DIST_TABLE * 2

        .WriteLine(String.Format("{0}{1}", PNTR_N2_DIST_LABEL, Mid(expPointers, iStart, PNTR_N2_DIST_TABLE * 2)))
        iStart += PNTR_N2_DIST_TABLE * 2

        .WriteLine(String.Format("{0}{1}", PNTR_LON_DIST_LABEL, Mid(expPointers, iStart, PNTR_LON_DIST_TABLE * 2)))
        iStart += PNTR_LON_DIST_TABLE * 2

        .WriteLine(String.Format("{0}{1}", PNTR_ARRAY_STRUCT_LABEL, Mid(expPointers, iStart, PNTR_ARRAYSTRUCT_DIST_TABLE * 2)))
        iStart += PNTR_ARRAYSTRUCT_DIST_TABLE * 2

        .WriteLine()

      End With

      oLogger = Nothing

    End Sub


    Public Shared Sub CreateNVDefTable(ByVal expNVDefTable As String, ByVal filename As String)

      Dim oLOGGER As IO.StreamWriter = pCreateLogger(filename)

      CreateNVDefTable(expNVDefTable, oLOGGER)

      oLOGGER.Close()
    End Sub
    ''' <summary>
    ''' Prints the version and NV count bytes, then consecutive 6-byte blocks. The number of blocks
    ''' comes from the remaining length, not from the NV count field.
    ''' </summary>
    Public Shared Sub CreateNVDefTable(ByVal expNVDefTable As String, ByVal logger As System.IO.StreamWriter)

      Dim iStart As Integer = 1
      Dim iIndex As Integer

      Dim oLOGGER As IO.StreamWriter = logger

      With oLOGGER

        .WriteLine()
        .WriteLine(NV_DEF_TABLE_LABEL)
        .WriteLine()
        .WriteLine(expNVDefTable)

        .WriteLine(String.Format("{0}{1}", NV_VERSION_LABEL, Mid(expNVDefTable, iStart, NV_VERSION_LENGTH * 2)))
        iStart += NV_VERSION_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", NV_NUMBER_LABEL, Mid(expNVDefTable, iStart, NV_NUMBER_LENGTH * 2)))
        iStart += NV_NUMBER_LENGTH * 2

        ' The For limit is evaluated once. With 30 characters left, the index takes 12 and 24, so
        ' two 12-character blocks print and the last 6 characters do not; fewer than 12 characters
        ' print no block.
        For iIndex = NV_BLOCK_DESC_LENGTH * 2 To Len(Mid(expNVDefTable, iStart)) Step NV_BLOCK_DESC_LENGTH * 2

          .WriteLine(String.Format("{0}{1}", NV_BLOCK_DESC_LABEL, Mid(expNVDefTable, iStart, NV_BLOCK_DESC_LENGTH * 2)))
          iStart += NV_BLOCK_DESC_LENGTH * 2

        Next

        .WriteLine()

      End With

      oLOGGER = Nothing

    End Sub

    Public Shared Sub CreateCPDefTable(ByVal expCPDefTable As String, ByVal filename As String)
      Dim oLOGGER As IO.StreamWriter = pCreateLogger(filename)

      CreateCPDefTable(expCPDefTable, oLOGGER)

      oLOGGER.Close()

    End Sub
    ''' <summary>
    ''' Uses the same scheme as CreateNVDefTable, but with 4-byte blocks of 8 characters after the
    ''' version and count bytes.
    ''' </summary>
    Public Shared Sub CreateCPDefTable(ByVal expCPDefTable As String, ByVal logger As System.IO.StreamWriter)
      Dim iStart As Integer = 1
      Dim iIndex As Integer

      Dim oLOGGER As IO.StreamWriter = logger

      With oLOGGER

        .WriteLine()
        .WriteLine(CP_DEF_TABLE_LABEL)
        .WriteLine()
        .WriteLine(expCPDefTable)

        .WriteLine(String.Format("{0}{1}", NV_VERSION_LABEL, Mid(expCPDefTable, iStart, CP_VERSION_LENGTH * 2)))
        iStart += CP_VERSION_LENGTH * 2

        .WriteLine(String.Format("{0}{1}", CP_NUMBER_LABEL, Mid(expCPDefTable, iStart, CP_NUMBER_LENGTH * 2)))
        iStart += CP_NUMBER_LENGTH * 2

        ' For example, 20 characters after the two header bytes give indexes 8 and 16, so two
        ' blocks print and 4 characters are left over.
        For iIndex = CP_BLOCK_DESC_LENGTH * 2 To Len(Mid(expCPDefTable, iStart)) Step CP_BLOCK_DESC_LENGTH * 2

          .WriteLine(String.Format("{0}{1}", CP_BLOCK_DESC_LABEL, Mid(expCPDefTable, iStart, CP_BLOCK_DESC_LENGTH * 2)))
          iStart += CP_BLOCK_DESC_LENGTH * 2

        Next

        .WriteLine()

      End With

      oLOGGER = Nothing
    End Sub

    Public Shared Sub CreateCPValsTable(ByVal expCPValsTable As String, ByVal filename As String)

      Dim oLOGGER As IO.StreamWriter = pCreateLogger(filename)

      CreateCPValsTable(expCPValsTable, oLOGGER)

      oLOGGER.Close()

    End Sub
    ''' <summary>
    ''' Prints each byte of the CP values table as its own entry, numbered CP 1, CP 2 and so on,
    ''' each followed by a blank line.
    ''' </summary>
    Public Shared Sub CreateCPValsTable(ByVal expCPValsTable As String, ByVal logger As System.IO.StreamWriter)
      Dim iIndex As Integer = 1
      Dim iStart As Integer = 1
      Dim iChar As Integer

      Dim oLOGGER As IO.StreamWriter

      oLOGGER = logger

      With oLOGGER

        .WriteLine()
        .WriteLine(CP_VALS_TABLE_LABEL)
        .WriteLine()
        .WriteLine(expCPValsTable)

        ' Starting at 2 and stepping by 2 gives one pass per full byte. "0A0B0C" prints CP 1:0A,
        ' CP 2:0B and CP 3:0C, and a trailing odd character is skipped.
        For iChar = iIndex * 2 To Len(expCPValsTable) Step 2

          .WriteLine(String.Format("{0}{1}", CP_VAL_LABEL & iIndex.ToString & ":", Mid(expCPValsTable, iStart, 2)))

          .WriteLine()
          iStart += 2

          iIndex += 1
        Next

      End With

      oLOGGER = Nothing

    End Sub

    ''' <summary>
    ''' Writes every element into the same .txt file, each one as a full objects-table section, in
    ''' array order.
    ''' </summary>
    Public Shared Sub CreateObjectsTable(ByVal expObjsTable() As String, ByVal filename As String)

      Dim oLOGGER As IO.StreamWriter = pCreateLogger(filename)

      For index As Integer = 0 To expObjsTable.Length - 1
        CreateObjectsTable(expObjsTable(index), oLOGGER)
      Next

      oLOGGER.Close()

    End Sub

    ''' <summary>
    ''' Splits off the 2-byte size, the 1-byte count and the 1-byte version, 8 characters in all.
    ''' The rest goes to pSplitObjsConfig as back-to-back object records.
    ''' </summary>
    Public Shared Sub CreateObjectsTable(ByVal expObjTable As String, ByVal logger As IO.StreamWriter)
      Dim sObjs As String
      Dim iStart As Integer = 1
      Dim oLOGGER As IO.StreamWriter

      oLOGGER = logger
      With oLOGGER

        .WriteLine()
        .WriteLine(OBJS_TABLE_LABEL)
        .WriteLine()
        .WriteLine(expObjTable)

        .WriteLine(String.Format("{0}{1}", OBJS_SIZE_LABEL, Mid(expObjTable, iStart, OBJS_TABLE_SIZE * 2)))
        iStart += OBJS_TABLE_SIZE * 2

        .WriteLine(String.Format("{0}{1}", OBJS_NUMBER_LABEL, Mid(expObjTable, iStart, NUM_OF_OBJS * 2)))
        iStart += NUM_OF_OBJS * 2

        .WriteLine(String.Format("{0}{1}", OBJS_VERSION_LABEL, Mid(expObjTable, iStart, OBJS_VERSION * 2)))
        iStart += OBJS_VERSION * 2

        sObjs = Mid(expObjTable, iStart)
        .WriteLine(OBJS_CONFIGURATION_LABEL)
        .WriteLine(sObjs)

        ' pSplitObjsConfig walks records until their summed sizes reach the string's length.
        pSplitObjsConfig(sObjs, logger)

      End With

      oLOGGER = Nothing

    End Sub
    ''' <summary>
    ''' Prints iNDesc descriptors of 20 characters each. As a side effect, it resets and refills the
    ''' shared device count and control area fields.
    ''' </summary>
    Public Shared Sub createDescriptorsLogger(ByVal expDesc As String, ByVal logger As System.IO.StreamWriter, ByVal iNDesc As Integer)
      Dim iStart = 1
      Dim iIndex As Integer

      iNDevice = 0
      iControlAreaDim = 0

      With logger
        .WriteLine()
        .WriteLine(DESC_TABLE_LABEL)
        .WriteLine()
        For iIndex = 0 To iNDesc - 1
          .WriteLine(String.Format("{0}{1}", DESC_ID_LABEL, Mid(expDesc, iStart, DESC_ID * 2)))
          ' A descriptor counts as a device when its ID is the hex text "20", compared as text.
          If Mid(expDesc, iStart, DESC_ID * 2) = "20" Then
            iNDevice += 1
          End If
          iStart += DESC_ID * 2

          .WriteLine(String.Format("{0}{1}", DESC_ADD_LABLE, Mid(expDesc, iStart, DESC_ADR * 2)))
          iStart += DESC_ADR * 2

          .WriteLine(String.Format("{0}{1}", DESC_AREA_OFFSET_LABLE, Mid(expDesc, iStart, DESC_PNTR_AREA * 2)))
          ' This is overwritten on each pass, so after the loop it holds the last descriptor's
          ' offset.
          iControlAreaStart = Val(HEX_FORM & Mid(expDesc, iStart, DESC_PNTR_AREA * 2))
          iStart += DESC_PNTR_AREA * 2

          .WriteLine(String.Format("{0}{1}", DESC_AREA_DIM_LABLE, Mid(expDesc, iStart, DESC_DIM_AREA * 2)))
          ' Dimensions accumulate across descriptors; for example, &H10 and &H20 give 48 bytes.
          iControlAreaDim += Val(HEX_FORM & Mid(expDesc, iStart, DESC_DIM_AREA * 2))
          iStart += DESC_DIM_AREA * 2

          .WriteLine()
        Next
      End With

    End Sub

    ''' <summary>
    ''' Prints the device address table raw, without splitting it into fields.
    ''' </summary>
    Public Shared Sub createDevAdrTableLogger(ByVal sExpDevAdrTable As String, ByVal oLogger As System.IO.StreamWriter)

      With oLogger
        .WriteLine()

        .WriteLine(DEV_ADR_TAB_LABLE)
        .WriteLine(sExpDevAdrTable)
        .WriteLine()
      End With

    End Sub

    Public Shared Sub CreateN2Table(ByVal expN2Table As String, ByVal filename As String)
    End Sub
    ''' <summary>
    ''' Like the LON and translation writers, this prints its slice raw between blank lines.
    ''' </summary>
    Public Shared Sub CreateN2Table(ByVal expN2Table As String, ByVal logger As System.IO.StreamWriter)

      With logger

        .WriteLine()

        .WriteLine(N2_TAB_LABLE)
        .WriteLine(expN2Table)

        .WriteLine()

      End With

    End Sub

    Public Shared Sub CreateLONTable(ByVal expN2Table As String, ByVal filename As String)
    End Sub
    Public Shared Sub CreateLONTable(ByVal expN2Table As String, ByVal logger As System.IO.StreamWriter)

      With logger

        .WriteLine()

        .WriteLine(LON_TAB_LABLE)
        .WriteLine(expN2Table)

        .WriteLine()

      End With

    End Sub

    Public Shared Sub createTranlationTableLogger(ByVal sExpTranslationTable As String, ByVal logger As System.IO.StreamWriter)

      With logger

        .WriteLine()

        .WriteLine(TRANSLATION_TABLE_LABLE)
        .WriteLine(sExpTranslationTable)

        .WriteLine()

      End With

    End Sub

    ''' <summary>
    ''' Reads a structure count byte and an array count byte, then prints that many 2-byte structure
    ''' entries followed by that many 2-byte array entries. A count of zero skips its loop.
    ''' </summary>
    Public Shared Sub createArrStructTableLogger(ByVal sExpArrStructTable As String, ByVal logger As System.IO.StreamWriter)
      Dim iStart As Integer = 1
      Dim iNumOfArray As Integer
      Dim iNumOfStruct As Integer
      Dim iIndex As Integer

      With logger
        .WriteLine()
        .WriteLine(ARRAY_STRUCT_LABEL)
        .WriteLine(sExpArrStructTable)
        .WriteLine()

        .WriteLine(String.Format("{0}{1}", "NUM STRUTTURE (1) : ", Mid(sExpArrStructTable, iStart, 2)))
        iNumOfStruct = Val(HEX_FORM & Mid(sExpArrStructTable, iStart, 2))
        iStart += 2

        .WriteLine(String.Format("{0}{1}", "NUM ARRAY (1) : ", Mid(sExpArrStructTable, iStart, 2)))
        iNumOfArray = Val(HEX_FORM & Mid(sExpArrStructTable, iStart, 2))
        iStart += 2

        If iNumOfStruct <> 0 Then
          For iIndex = 1 To iNumOfStruct
            .WriteLine(String.Format("{0}{1}{2}", "STRUTTURE ", iIndex.ToString, Mid(sExpArrStructTable, iStart, 4)))
            iStart += 4
          Next
        End If
        If iNumOfArray <> 0 Then
          For iIndex = 1 To iNumOfArray
            .WriteLine(String.Format("{0}{1}{2}", "ARRAY ", iIndex.ToString, Mid(sExpArrStructTable, iStart, 4)))
            iStart += 4
          Next
        End If
      End With

    End Sub

#End Region

#Region "Private Shared Functions" 

    ''' <summary>
    ''' Builds the path from the input name without its extension plus .txt, with no _Simul suffix;
    ''' data.bin gives data.txt. An input already ending in .txt names the same path.
    ''' </summary>
    Private Shared Function pCreateLogger(ByVal filename As String) As System.IO.StreamWriter

      Dim oFI As New IO.FileInfo(filename)
      Dim sNewFileName As String = LSet(oFI.FullName, oFI.FullName.Length - oFI.Extension.Length)

      Return New IO.StreamWriter(String.Format("{0}{1}", sNewFileName, LOGGER_EXTENSION))

    End Function

    ''' <summary>
    ''' Walks back-to-back object records. A record's first byte is its size in bytes, and a
    ''' non-zero size marks a plain record of size, ID and references. A zero size marks a record
    ''' whose length comes from a 2-byte CDB size at bytes 3-4. The object ID is read once, from the
    ''' first record, and it picks the layout of every record.
    ''' </summary>
    Private Shared Sub pSplitObjsConfig(ByVal objsConfig As String, ByVal logger As IO.StreamWriter)

      Dim bDistr As Boolean
      Dim iObjCP As Integer
      Dim iIndex As Integer = 1
      Dim iObjSize As Integer
      Dim sSize As String
      Dim sObjId As String
      Dim sOptionCp As String
      Dim iOptionCpValue As Integer
      Dim iStart As Integer = 1

      Dim oLOGGER As IO.StreamWriter
      Dim iStop As Integer = objsConfig.Length

      sSize = Left(objsConfig, 2)

      ' Lengths are kept in characters; for example, a size of &H08 gives 16.
      iObjSize = Val(HEX_FORM & sSize) * 2
      bDistr = (iObjSize = 0)

      oLOGGER = logger

      ' Characters 3-6 hold the second and third bytes. The comparisons below keep using this
      ' first ID for every later record.
      sObjId = Mid(objsConfig, 3, 4)

      ' *****************************************************************************
      '             define object table type (fixed)
      ' Content of ObjsTable (1 Anl INP, 1 Anl OUT, 1 Digital INP...,16 + 15)
      ' *****************************************************************************
      If bDistr Then

        ' For ID "0515", the record length is the CDB size plus the 2-byte field at bytes 5-6, the
        ' one printed as DDB SIZE, both doubled to characters. For example, &H0020 and &H0010 give
        ' 64+32 = 96.
        If sObjId = "0515" Then

          sSize = Mid(objsConfig, 7, 4)
          sOptionCp = Mid(objsConfig, 11, 4)
          iOptionCpValue = Val(HEX_FORM & sOptionCp) * 2
          iObjSize = Val(HEX_FORM & sSize) * 2 + iOptionCpValue

        Else
          sSize = Mid(objsConfig, 7, 4)
          iObjSize = Val(HEX_FORM & sSize) * 2

        End If

      End If

      Try

        Do
          With oLOGGER

            .WriteLine(String.Format("{0}{1}", "OBJECT_", iIndex))

            If bDistr Then

              If sObjId = "0515" Then

                ' The fixed part of this layout is 50 characters: 2+4+4+4, then five 2-character
                ' counts, six 2-character bytes, 4 for MTBC, 2 for DOPT and 8 spare. The rest of
                ' iObjSize is the variable CDB.
                .WriteLine(String.Format("{0}{1}", "FIXED SIZE : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "OBJECT_ID : ", Mid(objsConfig, iStart, 4)))
                iStart += 4

                ' The CDB size was already read into sSize, so here only the position moves past
                ' it.
                .WriteLine(String.Format("{0}{1}", "CDB SIZE : ", sSize))
                iStart += 4

                .WriteLine(String.Format("{0}{1}", "DDB SIZE : ", Mid(objsConfig, iStart, 4)))
                iStart += 4

                .WriteLine(String.Format("{0}{1}", "NUM OF DIGITAL INPS : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "NUM OF DIGITAL OUTS : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "NUM OF ANALOG INPS : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "NUM OF ANALOG OUTS : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "NUM OF DIGITAL COUNTERS : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "PRIORITY : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "N2 ADDRESS : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "XTIOMAP : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "XTIOTYP : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "XTIOMOD : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "XTS : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "MTBC : ", Mid(objsConfig, iStart, 4)))
                iStart += 4

                .WriteLine(String.Format("{0}{1}", "DOPT : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "SPARE : ", Mid(objsConfig, iStart, 8)))
                iStart += 8

                ' A record shorter than 50 characters makes this length negative. Mid then throws,
                ' and the Catch below reports it.
                .WriteLine(String.Format("{0}{1}", "VARIABLE LENGTH CDB : ", Mid(objsConfig, iStart, iObjSize - 50)))
                iStart += iObjSize - 50

              Else

                ' The fixed part here is 18 characters: size, ID, CDB size, DDB size, and the
                ' input and output counts. The rest of the record is object references.
                .WriteLine(String.Format("{0}{1}", "FIXED SIZE : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "OBJECT_ID : ", Mid(objsConfig, iStart, 4)))
                iStart += 4

                .WriteLine(String.Format("{0}{1}", "CDB SIZE : ", sSize))
                iStart += 4

                .WriteLine(String.Format("{0}{1}", "DDB SIZE : ", Mid(objsConfig, iStart, 4)))
                iStart += 4

                .WriteLine(String.Format("{0}{1}", "NUM OF INPS : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "NUM OF OUTS : ", Mid(objsConfig, iStart, 2)))
                iStart += 2

                .WriteLine(String.Format("{0}{1}", "OBJECT REFERENCES : ", Mid(objsConfig, iStart, iObjSize - 6 - 12)))
                iStart += iObjSize - 18
              End If

            Else

              ' A plain record is a 2-character size and a 4-character ID, with references filling
              ' the rest; a size of &H08 leaves 16-6 = 10 reference characters.
              .WriteLine(String.Format("{0}{1}", "SIZE : ", sSize))
              iStart += 2

              .WriteLine(String.Format("{0}{1}", "OBJECT_ID : ", Mid(objsConfig, iStart, 4)))
              iStart += 4

              .WriteLine(String.Format("{0}{1}", "OBJECT REFERENCES : ", Mid(objsConfig, iStart, iObjSize - 6)))
              iStart += iObjSize - 6
            End If

            ' *****************************************************************************
            '   Update variables values
            ' *****************************************************************************
            iObjCP += iObjSize

            ' Each branch moves iStart by exactly iObjSize, so iStart stays at iObjCP+1 and this
            ' reads the next record's first byte. The loop ends once iObjCP reaches the string
            ' length.
            sSize = Mid(objsConfig, iStart, 2)
            iObjSize = Val(HEX_FORM & sSize) * 2

            bDistr = (iObjSize = 0)

            If bDistr Then

              ' A zero-size record takes its length from the CDB size at record characters 7-10.
              ' For ID "0515", the field at characters 11-14 is added, which matches the first
              ' record's rule above.
              sSize = Mid(objsConfig, iStart + 6, 4)
              iObjSize = Val(HEX_FORM & sSize) * 2
              If sObjId = "0515" Then
                iObjSize += Val(HEX_FORM & Mid(objsConfig, iStart + 10, 4)) * 2
              End If

            End If

            iIndex += 1

          End With
        Loop Until iObjCP >= objsConfig.Length


      Catch myException As Exception

        ' Any exception, such as a negative Mid length from a short record, is shown in a message
        ' box. The method then returns, leaving the output written so far.
        MsgBox(myException.ToString)

      Finally

      End Try

    End Sub

    ''' <summary>
    ''' Dumps one control application area: a 20-byte header and seven 2-byte pointers, then tables
    ''' cut from the end backwards. Each pointer is a byte offset from the start of the given
    ''' string, and a zero pointer marks a table as absent. A table runs from its offset to the
    ''' start of the next later table, so the tables must lie in the order objects, NV definitions,
    ''' CP definitions, N2, LON, CP values, NV values.
    ''' </summary>
    Private Shared Sub _createControlAppAreaLogger(ByVal export As String, ByVal oLogger As IO.StreamWriter)

      Dim iObjsFrom As Integer
      Dim iNVsFrom As Integer
      Dim iCPFrom As Integer
      Dim iN2From As Integer
      Dim iLONFrom As Integer
      Dim iCPValsFrom As Integer
      Dim iNVValsFrom As Integer
      Dim iStringCounter As Integer

      Dim sHeader As String = Nothing
      Dim sPointers As String = Nothing
      Dim sNvs As String = Nothing
      Dim sCPs As String = Nothing
      Dim sNVVals As String = Nothing
      Dim sCPVals As String = Nothing
      Dim sLon As String = Nothing
      Dim sN2Table As String = Nothing
      Dim sObjs As String = Nothing
      Dim sFreeSpace As String = Nothing


      ' *****************************************************************************
      '   Creates header el.
      ' *****************************************************************************
      iStringCounter = 1
      sHeader = Mid(export, iStringCounter, HEADER_OF_CDB_LENGTH * 2)
      CreateStandAloneHeaderLogger(sHeader, oLogger)
      iStringCounter += HEADER_OF_CDB_LENGTH * 2

      ' *****************************************************************************
      '   Creates pointers el.
      ' *****************************************************************************
      sPointers = Mid(export, iStringCounter, POINTERS_LIST * 2)
      ' The pointers sit right after the 20-byte header, at characters 41-68.
      CreatePointersLogger(sPointers, oLogger)

      ' Restarts the counter to walk the 28 pointer characters in 4-character steps.
      iStringCounter = 1
      ' *****************************************************************************
      '   Extract objects' table absolute pointer [Byte]
      ' *****************************************************************************
      iObjsFrom = CInt(Val(HEX_FORM & Mid(sPointers, iStringCounter, 4)))
      iStringCounter += 4
      ' *****************************************************************************
      '   Extract NV defs' table absolute pointer [Byte]
      ' *****************************************************************************
      iNVsFrom = CInt(Val(HEX_FORM & Mid(sPointers, iStringCounter, 4)))
      iStringCounter += 4
      ' *****************************************************************************
      '   Extract CP defs' table absolute pointer [Byte]
      ' *****************************************************************************
      iCPFrom = CInt(Val(HEX_FORM & Mid(sPointers, iStringCounter, 4)))
      iStringCounter += 4
      ' *****************************************************************************
      '   Extract N2 table absolute pointer [Byte]
      ' *****************************************************************************
      iN2From = CInt(Val(HEX_FORM & Mid(sPointers, iStringCounter, 4)))
      iStringCounter += 4
      ' *****************************************************************************
      '   Extract LON table absolute pointer [Byte]
      ' *****************************************************************************
      iLONFrom = CInt(Val(HEX_FORM & Mid(sPointers, iStringCounter, 4)))
      iStringCounter += 4
      ' *****************************************************************************
      '   Extract CP values table absolute pointer [Byte]
      ' *****************************************************************************
      iCPValsFrom = CInt(Val(HEX_FORM & Mid(sPointers, iStringCounter, 4)))
      iStringCounter += 4
      ' *****************************************************************************
      '   Extract NV values table absolute pointer [Byte]
      ' *****************************************************************************
      iNVValsFrom = CInt(Val(HEX_FORM & Mid(sPointers, iStringCounter, 4)))

      ' Tables are peeled off from the end. With a 200-character area and NV values at &H50 = 80,
      ' the last 200-160 = 40 characters become the NV values and the first 160 are left as free
      ' space for the next table.
      If iNVValsFrom > 0 Then
        ' *****************************************************************************
        '   Extract NV values table [String]
        ' *****************************************************************************

        sNVVals = Right(export, Len(export) - iNVValsFrom * 2)

      End If

      ' *****************************************************************************
      '   Extract free space area [String]
      ' *****************************************************************************
      sFreeSpace = Left(export, Len(export) - Len(sNVVals))

      ' A skipped table's string is still Nothing, which has length 0, so Left leaves the free
      ' space unchanged and an absent table does not shift the ones before it.
      If iCPValsFrom > 0 Then

        ' ************************************************************************
        '   Extract CP values table [String]
        ' ************************************************************************

        sCPVals = Right(sFreeSpace, Len(sFreeSpace) - iCPValsFrom * 2)
        ' Only CP values, CP definitions, NV definitions and objects are printed. NV values, LON
        ' and N2 are cut off only so that the tables before them end in the right place.
        CreateCPValsTable(sCPVals, oLogger)

      End If

      ' *****************************************************************************
      '   Extract free space area [String]
      ' *****************************************************************************
      sFreeSpace = Left(sFreeSpace, Len(sFreeSpace) - Len(sCPVals))

      ' A pointer beyond the remaining free space gives Right a negative length, which throws out
      ' of this method.
      If iLONFrom > 0 Then

        ' ************************************************************************
        '   Extract LON table, container id, if present
        ' ************************************************************************
        sLon = Right(sFreeSpace, Len(sFreeSpace) - iLONFrom * 2)

      End If

      ' *****************************************************************************
      '   Extract free space area [String]
      ' *****************************************************************************
      sFreeSpace = Left(sFreeSpace, Len(sFreeSpace) - Len(sLon))

      If iN2From > 0 Then

        ' ************************************************************************
        '   Extract N2 table [String]
        ' ************************************************************************
        sN2Table = Right(sFreeSpace, Len(sFreeSpace) - iN2From * 2)
      End If

      ' *****************************************************************************
      '   Extract free space area [String]
      ' *****************************************************************************
      sFreeSpace = Left(sFreeSpace, Len(sFreeSpace) - Len(sN2Table))

      If iCPFrom > 0 Then

        ' ************************************************************************
        '   Extract CP defs' table [String]
        ' ************************************************************************
        sCPs = Right(sFreeSpace, Len(sFreeSpace) - iCPFrom * 2)
        CreateCPDefTable(sCPs, oLogger)

      End If

      ' *****************************************************************************
      '   Extract free space area [String]
      ' *****************************************************************************
      sFreeSpace = Left(sFreeSpace, Len(sFreeSpace) - Len(sCPs))

      If iNVsFrom > 0 Then

        ' ************************************************************************
        '   Extract NV defs' table [String]
        ' ************************************************************************
        sNvs = Right(sFreeSpace, Len(sFreeSpace) - iNVsFrom * 2)
        CreateNVDefTable(sNvs, oLogger)

      End If

      ' *****************************************************************************
      '   Extract free space area [String]
      ' *****************************************************************************
      sFreeSpace = Left(sFreeSpace, Len(sFreeSpace) - Len(sNvs))

      If iObjsFrom > 0 Then

        ' ************************************************************************
        '   Extract objects' table [String]
        ' ************************************************************************
        sObjs = Right(sFreeSpace, Len(sFreeSpace) - iObjsFrom * 2)
        ' The objects table is whatever remains once every later table is removed, running from
        ' its offset to the first later table's offset.
        CreateObjectsTable(sObjs, oLogger)

      End If

    End Sub

#End Region

  End Class

End Namespace
