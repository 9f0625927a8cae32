' Defines one operation that gives an implementing section a new id string.
Namespace SolbeLia.ObveVik
  Public Interface IBuiltinSection
    Sub UpdateId(newId As String)
  End Interface

End Namespace
