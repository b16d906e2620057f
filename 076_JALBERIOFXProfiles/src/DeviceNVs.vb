Imports JALBERIO.Common.Items

Namespace JALBERIO.FX.Profiles
    ''' <summary>
    '''     Represents a list of Device Network Variables
    ''' </summary>
    <Serializable()> _
    Public Class DeviceNVs
        Inherits BaseSet

        ''' <summary>
        '''     Add a Network Variable
        ''' </summary>
        ''' <param name="NV" type="DeviceNV"></param>
        Overloads Overrides Sub Add(ByVal NV As BaseItem)
            ' Items that are not DeviceNV are ignored silently and the list is left unchanged.
            If TypeOf NV Is DeviceNV Then
                Dim dnv As DeviceNV = DirectCast(NV, DeviceNV)
                ' The index is the count before adding: the first NV gets 0 and the third gets 2.
                ' CType to Int16 overflows past 32767 entries.
                dnv.setIndex(CType(Me.Count, Int16))
                MyBase.Add(dnv)
            End If
        End Sub

        ''' <summary>
        '''     Add a Network Variable
        ''' </summary>
        ''' <param name="NV" type="BaseItem"></param>
        Overloads Sub Add(ByRef NV As DeviceNV)
            ' Same numbering rule as the BaseItem overload, without the type check.
            NV.setIndex(CType(Me.Count, Int16))
            MyBase.Add(NV)
        End Sub

        ''' <summary>
        '''     Network Variable item indexer
        ''' </summary>
        ''' <param name="Index"></param>
        ''' <value>Network Variable item</value>
        ''' <returns>DeviceNV</returns>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As DeviceNV
            Get
                Return DirectCast(MyBase.Item(Index), DeviceNV)
            End Get
        End Property
    End Class
End Namespace
