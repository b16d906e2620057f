Namespace JALBERIO.FX.Objects

    ''' <summary>
    ''' CDB field kinds of an object input; the value is the size of the field in bytes.
    ''' </summary>
    Public Enum MLmrInputDbTypes As Byte
        Normal = 2
        Extended = 3
    End Enum

    ''' <summary>
    ''' Database of an object output, numbered as eFWDBType: display values live in the DDB,
    ''' SNVT values in the SDB and alarm values in the ADB.
    ''' </summary>
    Public Enum MLmrOutputDbTypes
        Display = eFWDBType.DDB
        SNVT = eFWDBType.SDB
        Alarm = eFWDBType.ADB
    End Enum

End Namespace
