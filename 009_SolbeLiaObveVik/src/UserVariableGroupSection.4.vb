Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

''' <summary>
''' Represents a user variable GROUP section element of a <see cref="SolbeLia.ObveVik.Profile"/>.
''' </summary>
Public Class UserVariableGroupSection
    Inherits VariableGroupSection


#Region " CONSTRUCTOR "

    ''' <summary>
    ''' Adds no state of its own; every overload passes straight to VariableGroupSection, and
    ''' VariableSection has an overload taking this type.
    ''' </summary>
    Public Sub New(ByVal parent As VariablesSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
        MyBase.New(parent, e)
    End Sub

    Public Sub New(ByVal parent As ProfileSection)
        MyBase.New(parent)
    End Sub

#End Region

End Class

End Namespace
