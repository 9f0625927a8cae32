''' <summary>
''' Contract for tree nodes: each node exposes its child nodes as a collection.
''' </summary>
Public Interface IHierarchicalDataItem

    ReadOnly Property Children As HierarchicalDataItemCollection

End Interface
