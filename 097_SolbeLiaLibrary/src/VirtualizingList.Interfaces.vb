Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Diagnostics.CodeAnalysis
Imports System.Reactive.Subjects


''' <summary>
''' VirtualizingList
''' </summary>
Partial Public Class VirtualizingList(Of T)
    Implements IList, IList(Of T), INotifyCollectionChanged
End Class
