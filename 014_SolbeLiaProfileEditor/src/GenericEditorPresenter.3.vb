' Builds the property editors for profile sections. GetPropertyValueEditors reads the public
' properties of a section, or of a variable target, by reflection. It yields one weighted editor
' per editable property and picks the editor class from the property's type. A property value that
' matches none of the editor kinds is opened, and its own editors are yielded in its place.
' ExternalReferencePresenter shows a section that refers to the edited one and can have the active
' profile editor mode select it.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports System.IO
Imports System.Reflection

Public Class EditorPresenter : Inherits Library.PresenterBase

#Region " External references "

    Public Class ExternalReferencePresenter : Inherits Library.PresenterBase

#Region " Private Readonly Variables "

        Private _referencingSection As ProfileSection
        Private _goToCommand As Library.SimpleCommand

#End Region

#Region " Public Properties "

        Public ReadOnly Property ReferencingSection() As ProfileSection
            Get
                Return _referencingSection
            End Get
        End Property
        Public ReadOnly Property GotoSectionCommand() As Library.SimpleCommand
            Get
                Return _goToCommand
            End Get
        End Property
        Public ReadOnly Property Header() As String
            Get
                Return String.Format("({0}) {1}", _referencingSection.TypeName, _referencingSection.DisplayName)
            End Get
        End Property

#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Reaches the profile editor mode presenter through the service container's active mode
        ''' and asks it to select the referencing section; the result of that attempt is not used.
        ''' </summary>
        Private Sub GotoSection()
            Dim app As Application = Me.ServiceContainer
            Dim mode As ProfileEditorMode = app.ActiveMode
            Dim presenter As ProfileEditorModePresenter = mode.Presenter

            presenter.TrySetSelectedProfileSection(_referencingSection)
        End Sub

#End Region

#Region " Overrides "

        ''' <summary>
        ''' The base class is disposed first, then the section reference is dropped so this
        ''' presenter no longer holds it.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)

            _referencingSection = Nothing
        End Sub

#End Region

    End Class

#End Region

End Class

Partial Public Class GenericEditorPresenter(Of T As ProfileSectionPresenter) : Inherits EditorPresenter

#Region " Overrides "

#End Region

#Region " Protected Methods "

    ''' <summary>
    ''' Editors are yielded lazily, so the reflection, the lookup check and any exception only
    ''' happen as the caller enumerates; recursion flattens nested values into the same sequence.
    ''' </summary>
    Protected Iterator Function GetPropertyValueEditors(ByVal value As Object) As IEnumerable(Of ProfileSectionPropertyEditorPresenter)
        ' A property without WeightAttribute gets the running base and moves it on by 10; one with
        ' the attribute gets base plus Weight times 10 and moves it on by 1. For A (none), B
        ' (Weight 2), C (none) in that order: A=0 and base 10, B=10+20=30 and base 11, C=11 and
        ' base 21.
        Dim baseWeight As Integer = 0
        Dim weight As Integer = 0
        ' The order from GetPropertyOrder decides how the base grows, so reordering shifts every
        ' later weight.
        Dim orderedProperties As IEnumerable(Of PropertyInfo) = value.GetType().GetProperties().OrderBy(AddressOf GetPropertyOrder)

        For Each prop As PropertyInfo In orderedProperties
            ' Only properties carrying IsEditablePropertyAttribute, inherited ones included, get
            ' an editor; the attribute also supplies IsMultiline for strings.
            Dim editable As IsEditablePropertyAttribute = DirectCast(prop.GetCustomAttributes(GetType(IsEditablePropertyAttribute), True).FirstOrDefault(), IsEditablePropertyAttribute)
            If editable Is Nothing Then
                Continue For
            End If

            Dim weightAttribute As WeightAttribute = DirectCast(prop.GetCustomAttributes(GetType(WeightAttribute), True).FirstOrDefault(), WeightAttribute)
            If weightAttribute Is Nothing Then
                weight = baseWeight
                baseWeight += 10
            Else
                weight = baseWeight + weightAttribute.Weight * 10
                baseWeight += 1
            End If

            ' Each editor needs the ProfileSectionProperty object for the reflected property. A
            ' section supplies that object itself, and so does a VariableTargetType, whose Target
            ' is kept only for the error message.
            Dim section As ProfileSection = Nothing
            Dim sectionProperty As ProfileSectionProperty = Nothing
            If TypeOf value Is ProfileSection Then
                section = DirectCast(value, ProfileSection)
                sectionProperty = section.[Property](prop.Name)
            ElseIf TypeOf value Is VariableTargetType Then
                section = DirectCast(value, VariableTargetType).Target
                sectionProperty = DirectCast(value, VariableTargetType).[Property](prop.Name)
            End If

            ' Any other kind of value, or a name without a matching property object, stops the
            ' enumeration with an exception, so a nested value with editable properties must
            ' itself be a section or variable target.
            If sectionProperty Is Nothing Then
                Throw New InvalidOperationException(String.Format("Section {0} is missing ProFileSectionProperty object for property {1}", If(section IsNot Nothing, section.ToString(), value.ToString()), prop.Name))
            End If

            ' Types are compared for identity, so a subclass or Nullable form of these types falls
            ' through to the later branches.
            Dim propertyType As Type = prop.PropertyType
            If propertyType Is GetType(DirectoryInfo) Then
                Yield New ProfileSectionPropertyDirectoryInfoEditorPresenter(Me, DirectCast(sectionProperty, TypedProfileSectionProperty(Of DirectoryInfo)), weight)
            ElseIf propertyType Is GetType(FileInfo) Then
                Yield New ProfileSectionPropertyFileInfoEditorPresenter(Me, DirectCast(sectionProperty, TypedProfileSectionProperty(Of FileInfo)), weight)
            ElseIf propertyType Is GetType(Boolean) Then
                Yield New ProfileSectionPropertyEditorPresenter(Of Boolean)(Me, DirectCast(sectionProperty, TypedProfileSectionProperty(Of Boolean)), weight)
            ElseIf propertyType Is GetType(String) Then
                Yield New ProfileSectionPropertyStringEditorPresenter(Me, DirectCast(sectionProperty, TypedProfileSectionProperty(Of String)), weight, editable.IsMultiline)
            ElseIf propertyType Is GetType(Integer) Then
                Yield New ProfileSectionPropertyIntegerEditorPresenter(Me, DirectCast(sectionProperty, TypedProfileSectionProperty(Of Integer)), weight)
            ElseIf GetType(ProfileSection).IsAssignableFrom(prop.PropertyType) Then
                ' A parent reference is always built as a reference editor over the base
                ' ProfileSection type, whatever the declared property type is.
                If prop.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True).Count() > 0 Then
                    Dim presenterType As Type = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ProfileSection))
                    Dim constructor As ConstructorInfo = presenterType.GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(EditorPresenter), GetType(ProfileSectionReferenceProperty(Of ProfileSection)), GetType(Integer)}, Nothing)
                    Dim editor As ProfileSectionPropertyEditorPresenter = DirectCast(constructor.Invoke(New Object() {Me, sectionProperty, weight}), ProfileSectionPropertyEditorPresenter)
                    Yield editor
                Else
                    Dim genericType As Type
                    ' Only a property declared exactly as ActivitySection gets the activity
                    ' reference editor; other section types get the plain reference editor closed
                    ' over their declared type, found among non-public constructors taking parent,
                    ' property object and weight.
                    If prop.PropertyType Is GetType(ActivitySection) Then
                        genericType = GetType(ProfileSectionActivityReferenceEditorPresenter(Of ))
                    Else
                        genericType = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ))
                    End If
                    Dim presenterType As Type = genericType.MakeGenericType(New Type() {prop.PropertyType})
                    Dim constructor As ConstructorInfo = presenterType.GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(EditorPresenter), sectionProperty.GetType(), GetType(Integer)}, Nothing)
                    Dim editor As ProfileSectionPropertyEditorPresenter = DirectCast(constructor.Invoke(New Object() {Me, sectionProperty, weight}), ProfileSectionPropertyEditorPresenter)
                    Yield editor
                End If
            ElseIf sectionProperty.IsMultipleChoiceProperty Then
                Dim genericType As Type = GetType(ProfileSectionPropertyEditorPresenter(Of ))
                Dim presenterType As Type = genericType.MakeGenericType(New Type() {prop.PropertyType})
                Dim constructor As ConstructorInfo = presenterType.GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(EditorPresenter), sectionProperty.GetType(), GetType(Integer)}, Nothing)
                Dim editor As ProfileSectionPropertyEditorPresenter = DirectCast(constructor.Invoke(New Object() {Me, sectionProperty, weight}), ProfileSectionPropertyEditorPresenter)
                Yield editor
            Else
                ' Anything else is treated as a container: its current value is walked with the
                ' same rules, a Nothing value yields no editors, and the nested call starts its
                ' weights again at 0 instead of from this weight.
                Dim propertyValue As Object = prop.GetValue(value)
                If propertyValue IsNot Nothing Then
                    For Each nestedEditor As ProfileSectionPropertyEditorPresenter In GetPropertyValueEditors(propertyValue)
                        Yield nestedEditor
                    Next
                End If
            End If
        Next
    End Function

#End Region

End Class

Public Class DatabaseConnectionEditorPresenter : Inherits GenericEditorPresenter(Of DatabaseConnectionSectionPresenter)

#Region " Override "

#End Region

End Class

Public Class HttpConnectionEditorPresenter : Inherits GenericEditorPresenter(Of HttpConnectionSectionPresenter)

#Region " Overrides "

#End Region

End Class

Public Class TextFileListEditorPresenter : Inherits ListEditorPresenter(Of TextFileSection)

#Region " Overrides "

#End Region

End Class

Public Class QueryListEditorPresenter : Inherits ListEditorPresenter(Of QueryListSection)

#Region " Overrides "

#End Region

End Class

Public Class JsonHttpListEditorPresenter : Inherits ListEditorPresenter(Of JsonHttpListSection)

#Region " Overrides "

#End Region

End Class
