Namespace JALBERIO.FX.Profiles

    ''' <summary>
    ''' Set of communication parameters, presents TypeIIDeviceProfile.CPs configuration data.
    ''' </summary>
    Public Class FXDeviceCPs
        Inherits FXBaseSet

#Region " Construction / Destruction "
#End Region

#Region " Properties "
#End Region

#Region " Methods "

        ''' <summary>
        ''' Anything other than an FXDeviceCP is ignored without error.
        ''' </summary>
        Public Overrides Sub Add(ByRef CP As FXBaseItem)
            If TypeOf CP Is FXDeviceCP Then
                ' The index is the count before adding, so CPs get 0, 1, 2 in add order; CShort
                ' throws once the count passes 32767.
                CP.setIndex(CShort(Me.Count))
                MyBase.Add(CP)
            Else
            End If
        End Sub

        ''' <summary>
        ''' Add a new FXDeviceCP object to the collection.
        ''' </summary>
        Public Overloads Sub Add(ByRef CP As FXDeviceCP)
            CP.setIndex(CShort(Me.Count))
            MyBase.Add(CType(CP, FXBaseItem))
        End Sub

        ''' <summary>
        ''' Get CP by index.
        ''' </summary>
        ''' <param name="Index">0-based CP index.</param>
        Public Overloads ReadOnly Property Item(ByVal Index As Integer) As FXDeviceCP
            Get
                Return CType(MyBase.Item(Index), FXDeviceCP)
            End Get
        End Property

        ''' <summary>
        ''' Sort collection by index, ascending.
        ''' </summary>
        Public Overrides Sub Sort()
            ' Orders by Index through FXSimpleComparer, which casts every item to FXDeviceCP.
            MyBase.InnerList.Sort(New FXSimpleComparer)
        End Sub

#End Region

#Region " Helper Functions "

#End Region

    End Class

End Namespace
