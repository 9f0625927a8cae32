' Represents one activity type, such as "Subroutine", as a section that has no XML element of its
' own and reuses its parent activities section's element. When parsing, it keeps only the
' `cw:Activity` children whose `Type` attribute equals its type string. When a child is added, it
' stamps that same `Type` onto the child's element, so the element will match the filter on the
' next parse. Its `Id` joins the type with the parent's `Id`.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Partial Public Class ActivityTypeSection
        Inherits BuiltinProfileSection

#Region "Constructors"

        Friend Sub New()
        End Sub

        ''' <summary>
        ''' The element passed in is the parent's shared element; `activityType` is the string
        ''' matched against each activity's `Type` attribute.
        ''' </summary>
        Friend Sub New(e As XElement, activityType As String)
            MyBase.New(e)
            Me._activityType = activityType
        End Sub

#End Region

#Region "Properties"

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return ActivityType
            End Get
        End Property

        Public Overrides ReadOnly Property Id As String
            Get
                ' `_id` is cached only once a parent exists; before that, each call returns the
                ' hash code uncached, so the `Id` changes after the section is parented.
                If _id Is Nothing Then
                    If Parent Is Nothing Then
                        Return GetHashCode.ToString
                    Else
                        ' For example, type "ReadVariable" under a parent whose `Id` is "P1" gives
                        ' "ReadVariable@P1".
                        _id = $"{ActivityType}@{Parent.Id}"
                    End If
                End If
                Return _id
            End Get
        End Property

        Public ReadOnly Property ActivityType As String
            Get
                Return _activityType
            End Get
        End Property

#End Region

#Region "Functions"

        Protected Overrides Sub ParseLegacyData()
            ' This filter is what keeps sibling type sections apart, since they all read the same
            ' element.
            Dim activities As IEnumerable(Of XElement) = From act As XElement In Element.<cw:Activity> Where act.@Type = Me._activityType Select act
            ' The matching activities are parsed into this section before the base class does its
            ' own legacy parsing.
            ParseLegacyData(Of ActivitySection)(activities, $"{_activityType} activities", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides ReadOnly Property ChildrenContainerElement As XElement
            Get
                ' Children are placed straight into the parent's element, not into a wrapper, so
                ' the parent must be an `ActivitiesSection` or the cast throws.
                Return CType(Parent, ActivitiesSection).Element
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' With no parent there is no element to share, so a fresh `cw:Activities` element is
            ' made.
            If Parent Is Nothing Then
                Return <cw:Activities/>
            Else
                Return CType(Parent, ActivitiesSection).Element
            End If
        End Function

        Public Overrides Function ToString() As String
            If TypeOf Parent Is ModeActivitiesSection Then
                ' Under mode activities the nearest `ModeSection` name is prefixed, as in "Mode /
                ' Subroutine".
                Return $"{FindParent(Of ModeSection).DisplayName} / {ActivityType}"
            Else
                Return ActivityType
            End If
        End Function

        Public Overrides Sub AddChild(section As ProfileSection, Optional getParentFeature As Func(Of UserDefinedFeatureSection) = Nothing)
            MyBase.AddChild(section, getParentFeature)
            ' Runs after the base add, so the child's element exists. The child must be an
            ' `ActivitySection`.
            CType(section, ActivitySection).Element.@Type = Me.ActivityType
        End Sub

#End Region

    End Class
End Namespace
