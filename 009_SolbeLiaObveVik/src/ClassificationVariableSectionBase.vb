' Abstract base for profile sections that attach variables to the classification that owns them.
' Subclasses supply the variables through GetVariables and HasVariable, and VariableRef and
' ClassificationName derive lookup and display values from that list and from the parent section.
Namespace SolbeLia.ObveVik
Public MustInherit Class ClassificationVariableSectionBase
    Inherits UserDefinedProfileSection

    Protected Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(ByVal e As XElement)
        MyBase.New(e)

        ' A new element without an Id attribute gets a fresh GUID; an Id that is already present
        ' is kept unchanged.
        If e.Attribute("Id") Is Nothing Then
            e.SetAttributeValue("Id", Guid.NewGuid().ToString())
        End If
    End Sub

    Protected Sub New()
        
    End Sub

    Public ReadOnly Property ClassificationName As String
        Get
            Dim c = TryCast(Me.Parent, ClassificationSectionBase)
            ' Under any parent that is not a ClassificationSectionBase, the name falls back to the
            ' literal "?".
            If c Is Nothing Then
                Return "?"
            End If
            Return c.DisplayName
        End Get
    End Property

    ''' <summary>
    ''' The variables this classification adds.
    ''' </summary>
    Public MustOverride Function GetVariables() As IEnumerable(Of VariableSection)

    Public MustOverride Function HasVariable(ByVal variable As VariableSection) As Boolean

    ''' <summary>
    ''' The Id of the variable this classification adds (the first, for a group).
    ''' </summary>
    Public ReadOnly Property VariableRef As String
        Get
            ' Only the first variable counts, and a section with none yields an empty string
            ' rather than Nothing.
            Dim variable = GetVariables().FirstOrDefault()
            If variable Is Nothing Then Return String.Empty
            Return variable.Id
        End Get
    End Property

End Class
End Namespace
