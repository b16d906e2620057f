' Enumerations of hardware item kinds and of native value encodings; Converter picks how raw bytes
' are decoded and re-encoded by switching on eNativeType.
Namespace JALBERIO.FX.Types
    Public Enum eHwEnumType
        eAIChannel = 0
        eAISetup = 1
        eAIFanSetup = 2
        eDIChannel = 3
        eAOChannel = 4
        eAOSetup = 5
        eDOChannel = 6
        eRefrigerant = 7
    End Enum

    Public Enum eNativeType
        UN1 = 0
        SN1 = 1
        UN2 = 2
        SN2 = 3
        ShortFloat = 4
        Float = 5
        BF1 = 6
        BF2 = 7
        BF4 = 8
        Enumeration = 9
        Struct = 10
        Textual = 11
        User = 12
        Invalid = 13
    End Enum
End Namespace
