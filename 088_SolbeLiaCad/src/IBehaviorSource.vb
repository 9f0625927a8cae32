' Contract for objects that expose a ConfigurationBehavior, which can be read, replaced or
' removed, plus whether one is available.
Imports SolbeLia.Interfaces

Public Interface IBehaviorSource

#Region "Public Properties"

    ReadOnly Property IsBehaviorAvailable() As Boolean

    Property Behavior() As SolbeLia.Interfaces.ConfigurationBehavior

#End Region

#Region "Public Methods"

    Sub RemoveBehavior()

#End Region


End Interface
