' Application table with no behaviour of its own; every argument passes straight through to
' CDBApplicationTable.
Namespace JALBERIO.FX
Public Class CDBCpValueTable
    Inherits CDBApplicationTable

    Public Sub New(ByVal area As Byte(), ByVal fwCode As Int16, ByVal description As String, ByVal type As eCDBApplicationTable)
        MyBase.New(area, fwCode, description, type)
    End Sub
End Class
End Namespace
