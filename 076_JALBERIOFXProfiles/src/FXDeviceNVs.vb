Namespace JALBERIO.FX.Profiles

    ''' <summary>
    ''' Set of NV defenitions, presents TypeIIDeviceProfile1.NVs configuration data.
    ''' </summary>
    Public Class FXDeviceNVs
        Inherits FXBaseSet

#Region " Construction / Destruction "
#End Region

#Region " Properties "
#End Region

#Region " Methods "

        ''' <summary>
        ''' Anything other than an FXDeviceNV is ignored without error.
        ''' </summary>
        Public Overrides Sub Add(ByRef NV As FXBaseItem)
            If TypeOf NV Is FXDeviceNV Then
                ' The index is the count before adding, 0-based in add order; CShort throws once
                ' the count passes 32767.
                NV.setIndex(CShort(Me.Count))
                MyBase.Add(NV)
            Else
            End If
        End Sub

        ''' <summary>
        ''' Add a new FXDeviceNV object to the collection.
        ''' </summary>
        Public Overloads Sub Add(ByRef NV As FXDeviceNV)
            ' Same numbering as the untyped overload.
            NV.setIndex(CShort(Me.Count))
            MyBase.Add(CType(NV, FXBaseItem))
        End Sub

        ''' <summary>
        ''' Get NV by index.
        ''' </summary>
        ''' <param name="Index">0-based NV index.</param>
        Public Overloads ReadOnly Property Item(ByVal Index As Integer) As FXDeviceNV
            Get
                Return CType(MyBase.Item(Index), FXDeviceNV)
            End Get
        End Property

#End Region

#Region " Helper Functions "

#End Region

    End Class

End Namespace
