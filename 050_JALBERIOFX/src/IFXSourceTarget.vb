' Contracts for connection endpoints: a source lists its targets, while a target exposes one
' source, the link joining them, its compatible variable types, AddSource and Clear.
Imports JALBERIO.FX.Types
Namespace JALBERIO.FX
    Public Interface IFXSource
        Inherits IConnectionItem

        ReadOnly Property Targets() As FXTargets
    End Interface

    Public Interface IFXTarget
        Inherits IConnectionItem

        ReadOnly Property Source() As IFXSource
        ReadOnly Property Link() As BaseLink
        ReadOnly Property CompatibleList() As VariableTypeIDs
        Function AddSource(ByVal Src As IFXSource) As BaseLink
        Sub Clear()

    End Interface
End Namespace
