' A named application type that adds only a constructor to Application.
Imports JALBERIO.FX.Profiles

Namespace JALBERIO.FX.Applications

Public Class DesignApplication
    Inherits Application

    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

End Class

End Namespace
