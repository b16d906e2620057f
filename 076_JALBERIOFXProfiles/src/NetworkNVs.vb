Imports JALBERIO.Common.Items

Namespace JALBERIO.FX.Profiles
    ''' <summary>
    '''     Represents a list of Network Variables
    ''' </summary>
    <Serializable()> Public Class NetworkNVs
        Inherits BaseSet

        ''' <summary>
        '''     Add a Network Variable
        ''' </summary>
        ''' <param name="NV" type="NetworkNV"></param>
        Overloads Sub Add(ByVal NV As NetworkNV)
            ' The LonIndex comes from list position, while ExportIndex is set separately by the
            ' builder from the file. CType to Int16 throws past 32767 entries.
            NV.SetLonIndex(CType(Me.Count, Int16))
            MyBase.Add(NV)
        End Sub

        ''' <summary>
        '''     Network Variable item indexer
        ''' </summary>
        ''' <param name="Index"></param>
        ''' <value>Network Variable item</value>
        ''' <returns>NetworkNV</returns>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As NetworkNV
            Get
                ' DirectCast throws InvalidCastException if the stored item is not a NetworkNV.
                Return DirectCast(MyBase.Item(Index), NetworkNV)
            End Get
        End Property

    End Class
End Namespace
