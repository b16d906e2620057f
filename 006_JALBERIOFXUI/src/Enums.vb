' Declares the connection-mode choice and the icon numbering used by the tree nodes. ImageIndex
' values are assigned directly to node ImageIndex and SelectedImageIndex, which pick pictures by
' position from the tree's image list.
Option Strict On
Option Explicit On

Public Enum eConnectMode
    eInternal
    eExternal
    eBoth
End Enum

#Region " ENUM ImageIndex "

''' <summary>
''' Each value is a position in the tree's image list. Renumbering a member, or inserting images out
''' of this order, moves every node that uses it to a different picture.
''' </summary>
Public Enum ImageIndex
    PROFILE_NODE = 0
    INPUTs_NODE = 1
    OUTPUTs_NODE = 2
    INTERNAL_OUTPUTs_NODE = 3
    ATTRIBUTEs_NODE = 4
    INPUT_NODE = 5
    OUTPUT_NODE = 6
    INTERNAL_OUTPUT_NODE = 7
    ATTRIBUTE_NODE = 8
    NVIs_NODE = 9
    NVOs_NODE = 10
    CPs_NODE = 11
    NVI_NODE = 12
    NVO_NODE = 13
    CP_NODE = 14
    TARGET_CONNECTION = 15
    SOURCE_CONNECTION = 16
    HW_INPUTs_NODE = 17
    HW_OUTPUTs_NODE = 18
    ANALOG_PORT_NODE_USED = 19
    DIGITAL_PORT_NODE_USED = 20
    HW_ANALOGs_NODE = 21
    HW_DIGITALs_NODE = 22
    MACRO_NODE = 23
    NVI_FIELD = 24
    NVO_FIELD = 25
    CP_FIELD = 26
    OBJECTS_PROFILE_NODE = 27
    ANALOG_PORT_NODE_UNUSED = 28
    DIGITAL_PORT_NODE_UNUSED = 29
    NVI_ALERT_NODE = 30
    NVI_GREY_NODE = 31
    CP_ALERT_NODE = 32
    CP_GREY_NODE = 33
    HW_PROFILE_NODE = 34
    ANALOG_PORT_NODE_ALERT = 35
    NVO_GREY_NODE = 36
    INPUT_MANDATORY_NODE = 37
    NVI_MANDATORY_NODE = 38
    CP_MANDATORY_NODE = 39
    XT_NODE = 40
    XP102_NODE = 41
    XP103_NODE = 42
    XP104_C_NODE = 43
    XP105_C_NODE = 44
    XP106_7_NODE = 45
End Enum

#End Region
