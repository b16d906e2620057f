Namespace JALBERIO.FX.Profiles

    ''' <summary>
    ''' Set of communication parameters, presents TypeIINetworkProfile.CPs configuration data.
    ''' </summary>
    Public Class FXNetworkCPs
        Inherits FXBaseSet

#Region " Construction / Destruction "
#End Region

#Region " Properties "
#End Region

#Region " Methods "

        ''' <summary>
        ''' Add a new CP object to the collection.
        ''' </summary>
        Public Overloads Sub Add(ByRef CP As FXNetworkCP)
            ' LonIndex is the count before adding: 0, 1, 2 in add order. CShort throws once the
            ' count passes 32767.
            CP.SetLonIndex(CShort(Me.Count))
            MyBase.Add(CType(CP, FXBaseItem))
        End Sub

        ''' <summary>
        ''' Get CP by index.
        ''' </summary>
        ''' <param name="Index">0-based CP index.</param>
        Public Overloads ReadOnly Property Item(ByVal Index As Integer) As FXNetworkCP
            Get
                Return CType(MyBase.Item(Index), FXNetworkCP)
            End Get
        End Property

#End Region

#Region " Helper Functions "
#End Region

    End Class
End Namespace
