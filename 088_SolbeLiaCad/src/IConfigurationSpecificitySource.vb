' Contract for objects whose configuration specificity can be read, set or removed, exposing
' whether that behavior is available.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Public Interface IConfigurationSpecificitySource

    ReadOnly Property IsBehaviorAvailable As Boolean

    Property ConfigurationSpecificity As ConfigurationSpecificity

    Sub RemoveConfigurationSpecificity()

End Interface
