' Typed list of CDBArea objects that callers read either by position or by firmware code.
Namespace JALBERIO.FX
Public Class CDBAreas
    Inherits System.Collections.CollectionBase

    Public Sub Add(ByVal cdbArea As CDBArea)
        Me.InnerList.Add(cdbArea)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As CDBArea
        Get
            Return DirectCast(Me.InnerList.Item(index), CDBArea)
        End Get
    End Property

    ''' <summary>
    ''' Linear scan that returns the first area whose FwCode matches, or Nothing; callers must pass
    ''' an Int16, because an Integer argument binds to the positional indexer.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal fwCode As Int16) As CDBArea
        Get
            For i As Integer = 0 To Me.InnerList.Count - 1
                If (DirectCast(Me.InnerList.Item(i), CDBArea).FwCode = fwCode) Then Return DirectCast(Me.InnerList.Item(i), CDBArea)
            Next

            Return Nothing
        End Get
    End Property

End Class
End Namespace
