''' <summary>
''' Lets an implementer raise one event when a simulable input's value changes.
''' </summary>
Friend Interface IItemValueModifier
  Event ItemValueModified As ItemValueModifiedHandler
End Interface
