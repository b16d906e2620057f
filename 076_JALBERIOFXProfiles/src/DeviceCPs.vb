Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Profiles
    ''' <summary>
    '''     Represents a list of Device CONfiguration Properties
    ''' </summary>
    <Serializable()> _
    Public Class DeviceCPs
        Inherits BaseSet

        ''' <summary>
        '''     Add a Configuration Property
        ''' </summary>
        ''' <param name="CP" type="DeviceCP"></param>
        Overloads Overrides Sub Add(ByVal CP As BaseItem)
            ' Items that are not DeviceCP are dropped silently: nothing is added and no error is
            ' raised.
            If TypeOf CP Is DeviceCP Then
                Dim dcp As DeviceCP = DirectCast(CP, DeviceCP)
                ' The index is the count before adding, so items are numbered 0, 1, 2 in order of
                ' addition. CType to Int16 throws OverflowException past 32767 items.
                dcp.setIndex(CType(Me.Count, Int16))
                MyBase.Add(dcp)
            End If
        End Sub

        ''' <summary>
        '''     Add a Configuration Property
        ''' </summary>
        ''' <param name="CP" type="BaseItem"></param>
        Overloads Sub Add(ByRef CP As DeviceCP)
            ' Same numbering rule as the BaseItem overload, without the type check.
            CP.setIndex(CType(Me.Count, Int16))
            MyBase.Add(CP)
        End Sub

        ''' <summary>
        '''     Configuration Property item indexer
        ''' </summary>
        ''' <param name="Index"></param>
        ''' <value>Configuration Property item</value>
        ''' <returns>DeviceCP</returns>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As DeviceCP
            Get
                Return DirectCast(MyBase.Item(Index), DeviceCP)
            End Get
        End Property

        ''' <summary>
        '''     Sorts the list of object.
        '''     Override the sort order
        ''' </summary>
        Public Overrides Sub Sort()
            ' Reorders the inner list in place with SimpleComparer instead of the base order.
            MyBase.InnerList.Sort(New SimpleComparer())
        End Sub
    End Class
End Namespace
