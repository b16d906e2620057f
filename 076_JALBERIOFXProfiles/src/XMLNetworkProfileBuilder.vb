' A network profile builder that only passes its TypeBuilderEx on to NetworkProfileBuilder and
' adds no parsing or behaviour of its own.
Option Strict On
Option Explicit On

Imports System

Imports System.Security

' Value Object Library
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

' X-Space specific libraries.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Types
Imports JALBERIO.FX.Profiles

Namespace JALBERIO.FX.Profiles
    Public Class XMLNetworkProfileBuilder
        Inherits NetworkProfileBuilder

#Region " Constructors "

        Public Sub New( _
                        ByVal typeBuilder As TypeBuilderEx _
                      )
            MyBase.New(typeBuilder)
        End Sub

#End Region

    End Class
End Namespace
