' Exception type that carries an eErrorCode, read back through ErrCode, so callers can branch on a
' code instead of a message.
Imports JALBERIO.Common.Types

Imports JALBERIO.Common.Utilities
Namespace JALBERIO.FX
    Public Class BaseException
        Inherits Exception

        Private meErrorCode As eErrorCode

        ReadOnly Property ErrCode() As eErrorCode
            Get
                Return meErrorCode
            End Get
        End Property

    End Class
End Namespace
