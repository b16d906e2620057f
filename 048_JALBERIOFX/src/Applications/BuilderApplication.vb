' A named application type that adds nothing to DesignApplication beyond its constructor.
Imports JALBERIO.FX.Profiles

Namespace JALBERIO.FX.Applications

Public Class BuilderApplication
    Inherits DesignApplication

    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

End Class

End Namespace
