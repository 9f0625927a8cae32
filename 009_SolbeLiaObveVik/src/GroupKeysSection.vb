' Defines a built-in container of group keys and the user-defined key entries it holds. Each key
' is a single editable string on a cw:GroupKey element with a fresh GUID Id. During legacy parsing
' the container first detaches its own element from any XML parent, then turns its cw:GroupKey
' children into GroupKeySection objects.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">


Namespace SolbeLia.ObveVik

    Public Class GroupKeysSection
        Inherits BuiltinProfileSection

        Friend Sub New()
            DirectCast(MyBase.Parent, DetachedXmlElementSection).Element.Add(Me.Element)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Overrides Sub ParseLegacyData()
            ' XNode.Remove throws InvalidOperationException on an element with no parent, hence
            ' the check. The removed element keeps its GroupKey children, so the parse below still
            ' sees them.
            If Me.Element.Parent IsNot Nothing Then
                Me.Element.Remove()
            End If
            ParseLegacyData(Of GroupKeySection)(Me.Element.<cw:GroupKey>, "Group keys", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:GroupKeys/>
        End Function

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return True
            End Get
        End Property
    End Class

    Public Class GroupKeySection
        Inherits UserDefinedProfileSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New()
            DirectCast(MyBase.Parent, DetachedXmlElementSection).Element.Add(Me.Element)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub


        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:GroupKey Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        <IsEditableProperty()>
        Public Property Key As String
            Get
                Return Me.[Property]("Key").Value
            End Get
            Set(value As String)
                Me.[Property]("Key").Value = value
            End Set
        End Property
    End Class

End Namespace
