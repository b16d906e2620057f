Option Strict On
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Profiles

    ''' <summary>
    ''' NetworkProfile for APD section creation 
    ''' </summary>
    Public Class APDNetworkProfileBuilder
        Inherits NetworkProfileBuilder


        ''' <summary>
        ''' Creates and NetworkProfile class. 
        ''' </summary>
        ''' <param name="typeBuilder">TypeBuilder class to be used for type creation.</param>
        Public Sub New(ByVal typeBuilder As TypeBuilder)
            ' Adds no behaviour; all building is inherited from NetworkProfileBuilder and uses the
            ' given typeBuilder.
            MyBase.New(typeBuilder)
        End Sub

    End Class

End Namespace
