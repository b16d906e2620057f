Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Profiles
    ''' <summary>
    '''     Represents a list of Network ONfiguration Properties
    ''' </summary>
    <Serializable()> Public Class NetworkCPs
        Inherits BaseSet

        ''' <summary>
        '''     Adds a Network ONfiguration Property
        ''' </summary>
        ''' <param name="CP" type="NetworkCP"></param>
        Overloads Sub Add(ByRef CP As NetworkCP)
            ' The LonIndex is the count before insertion, so numbering is 0-based in insertion
            ' order. CType to Int16 throws past 32767 entries.
            CP.SetLonIndex(CType(Me.Count, Int16))
            MyBase.Add(CP)
        End Sub

        ''' <summary>
        '''     Network ONfiguration Property item indexer
        ''' </summary>
        ''' <param name="Index"></param>
        ''' <value>Network ONfiguration Property item</value>
        ''' <returns>NetworkCP</returns>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As NetworkCP
            Get
                ' DirectCast throws InvalidCastException if the stored item is not a NetworkCP.
                Return DirectCast(MyBase.Item(Index), NetworkCP)
            End Get
        End Property
        
    End Class
End Namespace
