' Builds the collapsible groups of a dynamic properties panel. The abstract base adds its own
' group box to the parent's user interface section as soon as it is constructed. The title block
' group only supplies a fixed header. The custom, summary and attribute groups pass the title
' block group and a fixed header to their base. Each of these three builds a field only for its
' own kind of document parameter and returns Nothing for any other kind, so one parameter list can
' be offered to every group.
Namespace SolbeLia.ObveVik

    Public MustInherit Class DynamicFieldGroupPresenter
        Inherits UserInterFaceElementPresenter

        Private _uiGroup As GroupBoxSection
        Private _IsExpanded As Boolean

        Public MustOverride ReadOnly Property Header As String

        ''' <summary>
        ''' The group box is created here rather than on first use, so every group has its section
        ''' as soon as it exists; the parent's GetTopLevelFeature is handed to AddChild as a
        ''' delegate.
        ''' </summary>
        Friend Sub New(ByVal parent As DynamicPropertiesPresenter)
            MyBase.New(parent)
            Me._uiGroup = Me.Parent.UserInterfaceSection.AddChild(Of GroupBoxSection)(AddressOf parent.GetTopLevelFeature)
        End Sub

        Public ReadOnly Property UiGroupSection As GroupBoxSection
            Get
                Return Me._uiGroup
            End Get
        End Property

        ''' <summary>
        ''' Returns the base Parent cast to DynamicPropertiesPresenter, the type this constructor
        ''' requires, so derived groups can call CreateVariableDefinitionFor without casting.
        ''' </summary>
        Friend Shadows ReadOnly Property Parent As DynamicPropertiesPresenter
            Get
                Return CType(MyBase.Parent, DynamicPropertiesPresenter)
            End Get
        End Property

        ''' <summary>
        ''' Only stores the flag: nothing here raises a change notification or touches the group
        ''' box.
        ''' </summary>
        Public Property IsExpanded As Boolean
            Get
                Return Me._IsExpanded
            End Get
            Set(value As Boolean)
                Me._IsExpanded = value
            End Set
        End Property

    End Class

    Public Class TitleBlockPropertiesGroup
        Inherits DynamicFieldGroupPresenter


        Friend Sub New(ByVal parent As DynamicPropertiesPresenter)
            MyBase.New(parent)

        End Sub

        Public Overrides ReadOnly Property Header As String
            Get
                Return "Title Block Properties"
            End Get
        End Property
    End Class

    Public Class CustomPropertiesGroup
        Inherits DocumentPropertiesGroup

        Friend Sub New(ByVal parent As DynamicPropertiesPresenter, titleBlockProps As TitleBlockPropertiesGroup)
            MyBase.New(parent, titleBlockProps, "Custom Properties")
        End Sub

        ''' <summary>
        ''' Any parameter that is not a CustomProperty gets Nothing, so only custom properties
        ''' appear in this group; the input is created inside this group's own box through the
        ''' parent.
        ''' </summary>
        Protected Overrides Function CreateFieldFor(cacheItem As DocumentParameter) As DynamicFieldPresenter
            If TypeOf cacheItem Is CustomProperty Then

                Dim variableInput As VariableInputSection = Me.Parent.CreateVariableDefinitionFor(MyBase.UiGroupSection, cacheItem)
                Return New DynamicFieldPresenter(Me, variableInput)
            Else
                Return Nothing
            End If

        End Function

    End Class

    Public Class SummaryInfoGroup
        Inherits DocumentPropertiesGroup

        Friend Sub New(ByVal parent As DynamicPropertiesPresenter, titleBlockProps As TitleBlockPropertiesGroup)
            MyBase.New(parent, titleBlockProps, "Summary Info")
        End Sub

        ''' <summary>
        ''' Same filter as the custom group, but it accepts only SummaryInfo parameters.
        ''' </summary>
        Protected Overrides Function CreateFieldFor(cacheItem As DocumentParameter) As DynamicFieldPresenter
            If TypeOf cacheItem Is SummaryInfo Then
                Dim variableInput As VariableInputSection = Me.Parent.CreateVariableDefinitionFor(MyBase.UiGroupSection, cacheItem)
                Return New DynamicFieldPresenter(Me, variableInput)
            Else
                Return Nothing
            End If

        End Function
    End Class

    Public Class AttributesGroup
        Inherits DocumentPropertiesGroup

        Friend Sub New(ByVal parent As DynamicPropertiesPresenter, titleBlockProps As TitleBlockPropertiesGroup)
            MyBase.New(parent, titleBlockProps, "Attributes")
        End Sub

        ''' <summary>
        ''' Accepts only Attribute parameters; every other parameter yields Nothing.
        ''' </summary>
        Protected Overrides Function CreateFieldFor(cacheItem As DocumentParameter) As DynamicFieldPresenter

            If TypeOf cacheItem Is Attribute Then

                Dim variableInput As VariableInputSection = Me.Parent.CreateVariableDefinitionFor(MyBase.UiGroupSection, cacheItem)
                Return New DynamicFieldPresenter(Me, variableInput)
            Else
                Return Nothing
            End If

        End Function

    End Class

End Namespace
