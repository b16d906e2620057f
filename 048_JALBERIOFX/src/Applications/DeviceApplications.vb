' Keeps DeviceApplication objects in insertion order on top of CollectionBase. It can be read by
' zero-based position or by searching for a matching Key.
Namespace JALBERIO.FX.Applications

Public Class DeviceApplications
    Inherits System.Collections.CollectionBase


#Region " Methods... "


    ''' <summary>
    ''' Duplicate keys are not rejected, so a key lookup returns only the first of them.
    ''' </summary>
    Sub Add(ByVal DevApplication As DeviceApplication)
        InnerList.Add(DevApplication)
    End Sub

#End Region

#Region " Properties... "

    Default ReadOnly Property Item(ByVal Index As Integer) As DeviceApplication
        Get
            ' An index outside 0 to Count - 1 throws, because of the underlying list.
            Return CType(InnerList.Item(Index), DeviceApplication)
        End Get
    End Property

    ''' <summary>
    ''' A linear scan that returns the first application whose Key equals key, or Nothing when none
    ''' matches or the collection is empty.
    ''' </summary>
    Default ReadOnly Property Item(ByVal key As [String]) As DeviceApplication
        Get
            Dim i As Integer
            Dim oApplication As DeviceApplication

            For i = 0 To InnerList.Count - 1

                oApplication = CType(InnerList.Item(i), DeviceApplication)
                If oApplication.Key = key Then
                    Return oApplication
                End If

            Next i

            Return Nothing
        End Get
    End Property

#End Region

End Class

End Namespace
