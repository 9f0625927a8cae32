' Document with document-level and per-configuration properties and an owner. Ownership can be
' taken, released or changed, and each of these calls returns a Boolean.
Imports System.Collections.Generic

Public Interface IPDMWDocument
    Inherits IPDMWObject

    ReadOnly Property Properties As IEnumerable(Of IPDMWProperty)
    ReadOnly Property Configurations As IEnumerable(Of IPDMWConfiguration)
    ReadOnly Property Owner As String

    Function TakeOwnership() As Boolean
    Function ReleaseOwnership() As Boolean
    Function ChangeOwnership(user As String) As Boolean
    ''' <summary>
    ''' Adds a property as a name and string value pair.
    ''' </summary>
    Sub AddProperty(name As String, value As String)

End Interface
