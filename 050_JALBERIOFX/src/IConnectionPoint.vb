' Defines the two ends of a link: a target holds one source, its BaseLink and a compatible-type
' list, while a source exposes a Targets collection.
Namespace JALBERIO.FX
  Public Interface ITarget : Inherits IConnectionItem

    ReadOnly Property Source() As ISource
    ReadOnly Property Link() As BaseLink
    ReadOnly Property CompatibleList() As Types.VariableTypeIDs
    Function AddSource(ByVal Src As ISource) As BaseLink
    Sub Clear()

  End Interface

  Public Interface ISource : Inherits IConnectionItem

    ReadOnly Property Targets() As Targets

  End Interface

End Namespace
