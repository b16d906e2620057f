Namespace JALBERIO.FX.Profiles

    ''' <summary>
    ''' Set of NV defenitions, presents TypeIINetworkProfile.NVs configuration data.
    ''' </summary>
    Public Class FXNetworkNVs
        Inherits FXBaseSet

#Region " Construction / Destruction "
#End Region

#Region " Properties "
#End Region

#Region " Methods "

        ''' <summary>
        ''' Add a new FXNetworkNV object to the collection.
        ''' </summary>
        Public Overloads Sub Add(ByRef NV As FXNetworkNV)
            ' LonIndex is the count before adding, 0-based in add order. CShort throws once the
            ' count passes 32767.
            NV.SetLonIndex(CShort(Me.Count))
            MyBase.Add(CType(NV, FXBaseItem))
        End Sub

        ''' <summary>
        ''' Get NV by index.
        ''' </summary>
        ''' <param name="Index">0-based NV index.</param>
        Public Overloads ReadOnly Property Item(ByVal Index As Integer) As FXNetworkNV
            Get
                Return CType(MyBase.Item(Index), FXNetworkNV)
            End Get
        End Property

#End Region

#Region " Helper Functions "

#End Region

    End Class

End Namespace
