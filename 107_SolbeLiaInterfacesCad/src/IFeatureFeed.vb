''' <summary>
''' Document update feed that names the previous, parent and child features involved.
''' </summary>
Public Interface IFeatureFeed
    Inherits IDocumentUpdateFeed


    ReadOnly Property PreviousFeature As IFeature
    ReadOnly Property ParentFeature As IFeature
    ReadOnly Property ChildFeature As IFeature
End Interface
