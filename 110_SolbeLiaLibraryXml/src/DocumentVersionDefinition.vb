''' <summary>
''' One version of a family of documents. Each definition wraps the one before it, so the chain runs
''' from the current version back to the first.
''' </summary>
Public Class DocumentVersionDefinition
    Private _name As String
    Private _version As DocumentVersion
    Private _previousDefinition As DocumentVersionDefinition

    ''' <summary>
    ''' The first version of the family named <paramref name="name"/>, for example "Profile".
    ''' </summary>
    Public Sub New(name As String, version As DocumentVersion)
        _name = name
        _version = version
    End Sub

    ''' <summary>
    ''' The version that follows <paramref name="previousDefinition"/> in the same family.
    ''' </summary>
    Public Sub New(previousDefinition As DocumentVersionDefinition, version As DocumentVersion)
        Me.New(previousDefinition.Name, version)
        _previousDefinition = previousDefinition
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property Version As DocumentVersion
        Get
            Return _version
        End Get
    End Property

    ''' <summary>
    ''' Nothing for the first version of the family.
    ''' </summary>
    Public ReadOnly Property PreviousDefinition As DocumentVersionDefinition
        Get
            Return _previousDefinition
        End Get
    End Property
End Class
