Namespace JALBERIO.FX.Compilers
    ''' <summary>
    ''' Firmware code given to the LON and N2 tables, which have no code of their own.
    ''' </summary>
    Public Enum eProfileType As Short
        NONE = -1
    End Enum
End Namespace
