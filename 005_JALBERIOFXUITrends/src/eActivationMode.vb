''' <summary>
''' Two-state switch; Disable is 0, the implicit default, and Enable is 1.
''' </summary>
Friend Enum eActivationMode

    Disable
    Enable

End Enum
