
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base of BomRow, Item.
    ''' </summary>
    Public MustInherit Class VariableSource

        Public Overridable ReadOnly Property IsRoot As Boolean
            Get
                Return Nothing
            End Get
        End Property
        Public Overridable ReadOnly Property DocumentType As Global.SolbeLia.Interfaces.Cad.DocumentType
            Get
                Return Nothing
            End Get
        End Property
        Protected Overridable ReadOnly Property ISelection_Parent As Global.SolbeLia.Interfaces.Cad.ISelection
            Get
                Return Nothing
            End Get
        End Property
        Protected Overridable Function CreateVariable(ByVal definition As VariableSection, ByVal initialValue As String) As VariableProxy
            Return Nothing
        End Function
        Public Overridable ReadOnly Property ReferencedConfiguration As DocumentReference
            Get
                Return Nothing
            End Get
        End Property
        Public Overridable ReadOnly Property ReferencedDocument As DocumentReference
            Get
                Return Nothing
            End Get
        End Property
        Public Overridable Property ValueSource As Global.SolbeLia.ObveVik.Activities.Api.VariableValueSource
            Get
                Return Nothing
            End Get
            Set(value As Global.SolbeLia.ObveVik.Activities.Api.VariableValueSource)
            End Set
        End Property
        Protected Overridable Function ResolveStaticClassificationBitmask() As Interfaces.Cad.ClassificationBitmask
            Return Nothing
        End Function
        Protected Overridable ReadOnly Property ISelection_FullPath As String
            Get
                Return Nothing
            End Get
        End Property
        Protected Overridable ReadOnly Property ISelection_Name As String
            Get
                Return Nothing
            End Get
        End Property
        Public Overridable ReadOnly Property AllCacheItems As IEnumerable(Of CacheItem)
            Get
                Return Nothing
            End Get
        End Property
        Friend Overridable Function GetValidationTypes(variableRef As String) As IEnumerable(Of VariableValidationType)
            Return Nothing
        End Function
        Protected Overridable Sub NotifyOnNext(value As Global.SolbeLia.Library.FeedBase)
        End Sub
    End Class

End Namespace
