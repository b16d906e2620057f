' Lists error codes numbered 0 to 7, then 9 and 10, with 8 skipped.
Namespace JALBERIO.FX
  Public Enum eErrorCode
    ERR_NO
    ERR_UNKNOWN_OBJ
    ERR_TOOMANY_OBJ
    ERR_APP_FORMAT
    ERR_APP_LENGTH
    ERR_MEM_LENGTH
    ERR_SDB_LENGTH
    ERR_INITIALIZATION
    ERR_INVPARAM = 9
    ERR_INVALIDENV = 10
  End Enum
End Namespace
