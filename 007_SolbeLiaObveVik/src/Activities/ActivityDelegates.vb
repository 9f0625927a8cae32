' Declares three generic workflow activity delegate types whose properties expose delegate
' arguments: one receives a dictionary, one yields a key, and one maps a current value to a new
' value.
Imports System.Activities

Namespace SolbeLia.ObveVik.Activities

Public Class UpdateDictionaryDelegate(Of TKey, TValue)
    Inherits ActivityDelegate

    Public Property Dictionary As DelegateInArgument(Of Dictionary(Of TKey, TValue))

End Class

Public Class ComposeDictionaryKeyDelegate(Of TKey)
    Inherits ActivityDelegate

    Public Property Key As DelegateOutArgument(Of TKey)

End Class


Public Class UpdateCollectionItemDelegate(Of TValue)
    Inherits ActivityDelegate

    Public Property CurrentValue As DelegateInArgument(Of TValue)
    Public Property NewValue As DelegateOutArgument(Of TValue)

End Class
End Namespace
