''' <summary>
''' Interface for a feature in a document
''' </summary>
Public Interface IFeatureInfo

    ''' <summary>
    ''' The name of the feature
    ''' </summary>
    ReadOnly Property Name As String

    ''' <summary>
    ''' The type of the feature
    ''' </summary>
    ReadOnly Property Type As FeatureType

    ''' <summary>
    ''' The native identifier of this object, if it is exposed by the underlying CAD system.
    ''' </summary>
    ReadOnly Property NativeIdentifier As Object

    ''' <summary>
    ''' The parent feature in the feature tree
    ''' </summary>
    ReadOnly Property ParentFeature As IFeatureInfo

    ''' <summary>
    ''' The parent document of this feature
    ''' </summary>
    ReadOnly Property ParentDocument As IDocumentInfo

    ''' <summary>
    ''' Whether the feature is suppressed; the interface only reports this and offers no way to
    ''' change it.
    ''' </summary>
    ReadOnly Property IsSuppressed As Boolean

End Interface
