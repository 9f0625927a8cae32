' Provides the shared activities section, which splits one XML element into three fixed
' activity-type sections: Subroutine, ReadVariable and WriteVariable. All three share this
' section's element and are exposed as read-only properties once `CreateChildren` has run.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
    Partial Public Class SharedActivitiesSection
        Inherits ActivitiesSection

#Region "Constructors"

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property SubRoutine As ActivityTypeSection
            Get
                Return _subroutine
            End Get
        End Property

        Public ReadOnly Property ReadVariable As ActivityTypeSection
            Get
                Return _readVariable
            End Get
        End Property

        Public ReadOnly Property WriteVariable As ActivityTypeSection
            Get
                Return _writeVariable
            End Get
        End Property

#End Region

#Region "Functions"

        Public Overrides Sub CreateChildren()
            ' The element is detached from any XML parent first.
            If Element.Parent IsNot Nothing Then
                Element.Remove()
            End If
            ' Each field is set before its `AddChild`, so the property is usable as soon as that
            ' child is attached.
            _subroutine = New ActivityTypeSection(Element, "Subroutine")
            AddChild(_subroutine, Nothing)
            _readVariable = New ActivityTypeSection(Element, "ReadVariable")
            AddChild(_readVariable, Nothing)
            _writeVariable = New ActivityTypeSection(Element, "WriteVariable")
            AddChild(_writeVariable, Nothing)
            ' The base children are created last, after the three type sections already exist.
            MyBase.CreateChildren()
        End Sub

#End Region

    End Class
End Namespace
