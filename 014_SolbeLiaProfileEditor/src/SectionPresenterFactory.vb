Imports System.Reflection
Imports SolbeLia.ObveVik

''' <summary>
''' Makes the presenter of a profile section: the class named after the section type with
''' "Presenter" added (OverrideFileNameSection gives OverrideFileNameSectionPresenter; a user-defined
''' feature folder gets FeatureSectionPresenter), made with the
''' constructor that takes the parent node, the mode presenter or the service container; a section
''' without such a class gets a plain ProfileSectionPresenter(Of T).
''' </summary>
Public Class SectionPresenterFactory

    Private Shared ReadOnly _instance As New SectionPresenterFactory
    Private ReadOnly _presenterTypes As New Dictionary(Of Type, Type) From {{GetType(UserDefinedFeatureSection), GetType(FeatureSectionPresenter)}}

    Public Shared ReadOnly Property Instance As SectionPresenterFactory
        Get
            Return _instance
        End Get
    End Property

    Public Function Create(parent As ProfileSectionPresenter, section As ProfileSection) As ProfileSectionPresenter
        Return Create(section, parent, parent.ProfileEditorModePresenter, parent.ServiceContainer)
    End Function

    Public Function Create(modePresenter As ProfileEditorModePresenter, section As ProfileSection) As ProfileSectionPresenter
        Return Create(section, Nothing, modePresenter, modePresenter.ServiceContainer)
    End Function

    Public Function Create(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As ProfileSection) As ProfileSectionPresenter
        Return Create(section, Nothing, Nothing, serviceContainer)
    End Function

    Private Function Create(section As ProfileSection,
                            parent As ProfileSectionPresenter,
                            modePresenter As ProfileEditorModePresenter,
                            serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer) As ProfileSectionPresenter
        If section Is Nothing Then Return Nothing
        Dim presenterType = GetPresenterType(section.GetType())
        Const flags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim candidates As New List(Of Object())
        If parent IsNot Nothing Then candidates.Add({parent, section})
        If modePresenter IsNot Nothing Then candidates.Add({modePresenter, section})
        If serviceContainer IsNot Nothing Then candidates.Add({serviceContainer, section})
        For Each args In candidates
            For Each ctor In presenterType.GetConstructors(flags)
                Dim parameters = ctor.GetParameters()
                If parameters.Length <> 2 Then Continue For
                If parameters(0).ParameterType.IsInstanceOfType(args(0)) AndAlso parameters(1).ParameterType.IsInstanceOfType(args(1)) Then
                    Return CType(ctor.Invoke(args), ProfileSectionPresenter)
                End If
            Next
        Next
        Throw New InvalidOperationException($"No presenter can be made for section type {section.GetType().Name}.")
    End Function

    Private Function GetPresenterType(sectionType As Type) As Type
        SyncLock _presenterTypes
            Dim presenterType As Type = Nothing
            If Not _presenterTypes.TryGetValue(sectionType, presenterType) Then
                presenterType = GetType(SectionPresenterFactory).Assembly.GetType($"{GetType(SectionPresenterFactory).Namespace}.{sectionType.Name}Presenter")
                If presenterType Is Nothing OrElse presenterType.IsAbstract OrElse presenterType.IsGenericTypeDefinition OrElse
                   Not GetType(ProfileSectionPresenter).IsAssignableFrom(presenterType) Then
                    presenterType = GetType(ProfileSectionPresenter(Of )).MakeGenericType(sectionType)
                End If
                _presenterTypes.Add(sectionType, presenterType)
            End If
            Return presenterType
        End SyncLock
    End Function

End Class
