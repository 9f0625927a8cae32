''' <summary>
''' Abstract base for objects that manage a document's configuration behavior: subclasses implement
''' getting and setting it, reporting whether it is available and removing it, and reach the
''' document given at construction through the protected Document property.
''' </summary>
Public MustInherit Class BehaviorSource
    Implements IBehaviorSource

#Region "Private Members"
    Private _doc As Document
#End Region

#Region "Constructors"
    Public Sub New(ByVal doc As Document)
        _doc = doc
    End Sub
#End Region

#Region "Abstract"
    Public MustOverride Property Behavior() As Interfaces.ConfigurationBehavior Implements IBehaviorSource.Behavior
    Public MustOverride ReadOnly Property IsBehaviorAvailable() As Boolean Implements IBehaviorSource.IsBehaviorAvailable
    Public MustOverride Sub RemoveBehavior() Implements IBehaviorSource.RemoveBehavior

#End Region

#Region "Protected Properties"
    Protected ReadOnly Property Document() As Document
        Get
            Return _doc
        End Get
    End Property
#End Region
End Class
