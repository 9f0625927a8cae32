' Wraps XML elements in the cw profile namespace as built-in profile sections. ActivityTypeSection
' has no element of its own: it borrows its parent ActivitiesSection's element and treats the
' Activity children whose Type attribute matches its activity type as its own. AddChild stamps
' that Type onto each activity it adds, so ParseLegacyData's filter finds it again.
' ClassificationRulesSection is a fixed "Rules" section backed by a ClassificationRules element.
Imports <xmlns:cw="http://www.profiles.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Partial Public Class ActivityTypeSection
        Inherits BuiltinProfileSection

        Friend Sub New()
        End Sub

        Friend Sub New(e As XElement, activityType As String)
            MyBase.New(e)
            _activityType = activityType
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return ActivityType
            End Get
        End Property

        Public Overrides ReadOnly Property Id As String
            Get
                ' The id is cached only once a parent exists; a parentless section returns its
                ' hash code uncached, so it gets a stable "Run@P1"-style id (type "Run", parent id
                ' "P1") after being attached.
                If _id Is Nothing Then
                    If Parent Is Nothing Then
                        Return GetHashCode().ToString()
                    End If
                    _id = ActivityType & "@" & Parent.Id
                End If
                Return _id
            End Get
        End Property

        Public ReadOnly Property ActivityType As String
            Get
                Return _activityType
            End Get
        End Property

        Protected Overrides Sub ParseLegacyData()
            ' Element is the shared parent element, so each type section filters its siblings'
            ' activities out by Type.
            ParseLegacyData(Of ActivitySection)(Element.<cw:Activity> _
                .Where(Function(e) e.@Type = _activityType) _
                .Select(Function(e) e), $"{_activityType} activities", Nothing)
            MyBase.ParseLegacyData()
        End Sub

        Protected Overrides ReadOnly Property ChildrenContainerElement As XElement
            Get
                ' DirectCast throws if the parent is not an ActivitiesSection.
                Return DirectCast(Parent, ActivitiesSection).Element
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim element As XElement
            If Parent Is Nothing Then
                ' Without a parent, a standalone Activities element is made.
                element = <cw:Activities/>
            Else
                element = DirectCast(Parent, ActivitiesSection).Element
            End If
            Return element
        End Function

        Public Overrides Function ToString() As String
            If TypeOf Parent Is ModeActivitiesSection Then
                Return $"{FindParent(Of ModeSection)().DisplayName} / {ActivityType}"
            Else
                Return ActivityType
            End If
        End Function

        Public Overrides Sub AddChild(section As ProfileSection, Optional ByVal getParentFeature As Func(Of UserDefinedFeatureSection) = Nothing)
            MyBase.AddChild(section, getParentFeature)
            ' The Type is written after the base add, so the child belongs to this section when
            ' parsed again.
            DirectCast(section, ActivitySection).Element.@Type = ActivityType
        End Sub

    End Class

    Public Class ClassificationRulesSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Protected Overrides ReadOnly Property Index As Integer
            Get
                Return 3
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Rules"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            Dim element = <cw:ClassificationRules/>
            Return element
        End Function

    End Class

End Namespace
