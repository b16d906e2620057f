Imports System.Collections
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Events
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.Events


''' <summary>
''' Row list whose add accepts only StateRow objects.
''' </summary>
Public Class StateRows
    Inherits CollectionBase

    Friend Sub add(ByVal stateRow As StateRow)
        InnerList.Add(stateRow)
    End Sub

    ''' <summary>
    ''' Each stored item is cast back to StateRow on read.
    ''' </summary>
    Friend Default ReadOnly Property item(ByVal index As Integer) As StateRow
        Get
            Return CType(InnerList(index), StateRow)
        End Get
    End Property

#Region "Constant"

#End Region
End Class
