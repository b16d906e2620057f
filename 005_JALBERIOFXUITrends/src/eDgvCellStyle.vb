''' <summary>
''' Three cell style states numbered implicitly: eNormal 0, eReadOnly 1, eDisable 2.
''' </summary>
Friend Enum eDgvCellStyle

    eNormal
    eReadOnly
    eDisable


End Enum
