' Reflection builds one editor presenter for each editable, visible property of a model object.
' Each editor gets a sort weight and is matched to the ProfileSection's property object of the
' same name. The property's declared type picks the editor: directory, file, boolean, string,
' integer, section reference or multiple choice. Any other type is handled by walking the nested
' value's own properties in a recursive call. Editors are yielded lazily, so the reflection work
' and any exception happen only while the caller enumerates.
Imports System.IO
Imports System.Reflection
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Partial Public Class GenericEditorPresenter(Of T As {ProfileSectionPresenter})
    Inherits EditorPresenter

    ''' <summary>
    ''' A Nothing modelValue throws NullReferenceException on the first MoveNext, not at the call.
    ''' </summary>
    Public Iterator Function GetPropertyValueEditors(ByVal modelValue As Object) As IEnumerable(Of ProfileSectionPropertyEditorPresenter)

        Dim typeInfo = modelValue.GetType()
        Dim props = typeInfo.GetProperties()

        ' weight is the running base, and currentWeight is the value handed to the editor built
        ' for the current property.
        Dim weight = 0
        Dim currentWeight = 0

        ' GetProperties gives no guaranteed order, so sorting by MetadataToken keeps the editor
        ' sequence stable from run to run.
        For Each p In props.OrderBy(Function(i) i.MetadataToken)

            Dim edit = CType(p.GetCustomAttributes(GetType(IsEditablePropertyAttribute), True).FirstOrDefault, IsEditablePropertyAttribute)

            If edit Is Nothing Then Continue For

            Dim hideAttribute = CType(p.GetCustomAttributes(GetType(HideInEditorAttribute), True).FirstOrDefault, HideInEditorAttribute)

            If hideAttribute IsNot Nothing Then Continue For

            Dim weightInfo = CType(p.GetCustomAttributes(GetType(WeightAttribute), True).FirstOrDefault, WeightAttribute)

            ' Worked example: properties A (no Weight), B (Weight 2) and C (no Weight) get 0,
            ' 10+2*10=30 and 11, and weight ends at 21.
            If weightInfo Is Nothing Then

                currentWeight = weight
                weight += 10

            Else

                currentWeight = weight + weightInfo.Weight * 10
                weight += 1

            End If

            ' Only a ProfileSection can supply property objects. For any other model value, every
            ' editable, visible property reaches the exception below.
            Dim modelSection = TryCast(modelValue, ProfileSection)
            Dim sectionProperty = If(modelSection Is Nothing, Nothing, modelSection.Property(p.Name))

            If sectionProperty Is Nothing Then

                Throw New InvalidOperationException($"Section {modelValue.ToString()} is missing ProFileSectionProperty object for property {p.Name}")

            End If

            Dim propertyType = p.PropertyType

            ' Type tests are exact, so a subclass of DirectoryInfo or FileInfo does not match here
            ' and falls through to the later branches.
            If propertyType = GetType(DirectoryInfo) Then

                Yield New ProfileSectionPropertyDirectoryInfoEditorPresenter(Me, CType(sectionProperty, TypedProfileSectionProperty(Of DirectoryInfo)), currentWeight)

            ElseIf propertyType = GetType(FileInfo) Then

                Yield New ProfileSectionPropertyFileInfoEditorPresenter(Me, CType(sectionProperty, TypedProfileSectionProperty(Of FileInfo)), currentWeight)

            ElseIf propertyType = GetType(Boolean) Then

                Yield New ProfileSectionPropertyEditorPresenter(Of Boolean)(Me, CType(sectionProperty, TypedProfileSectionProperty(Of Boolean)), currentWeight)

            ElseIf propertyType = GetType(String) Then

                ' A string with a choice list gets the generic editor. A free-text string gets the
                ' string editor, and the attribute's IsMultiline flag sets whether it is
                ' multiline.
                If sectionProperty.IsMultipleChoiceProperty Then

                    Yield New ProfileSectionPropertyEditorPresenter(Of String)(Me, CType(sectionProperty, TypedProfileSectionProperty(Of String)), currentWeight)

                Else

                    Yield New ProfileSectionPropertyStringEditorPresenter(Me, CType(sectionProperty, TypedProfileSectionProperty(Of String)), currentWeight, edit.IsMultiline)

                End If

            ElseIf propertyType = GetType(Integer) Then

                Yield New ProfileSectionPropertyIntegerEditorPresenter(Me, CType(sectionProperty, TypedProfileSectionProperty(Of Integer)), currentWeight)

            ElseIf GetType(ProfileSection).IsAssignableFrom(p.PropertyType) Then

                'Use Section reference type
                If p.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True).Count > 0 Then

                    ' A parent reference is always built over ProfileSection, whatever the
                    ' declared property type. The non-public constructor is matched by these exact
                    ' parameter types, and if none matches, ctor is Nothing and the Invoke call
                    ' fails.
                    Dim referenceType = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ProfileSection))

                    Dim ctor = referenceType.GetConstructor(BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {GetType(EditorPresenter),
                                                                                 GetType(ProfileSectionReferenceProperty(Of ProfileSection)),
                                                                                 GetType(Integer)}, Nothing)

                    Dim sectionPropertyEditor = CType(ctor.Invoke(New Object() {Me, sectionProperty, currentWeight}), ProfileSectionPropertyEditorPresenter)

                    Yield sectionPropertyEditor

                Else

                    Dim referenceTypeDefinition As Type

                    ' Only a property declared exactly as ActivitySection gets the activity
                    ' reference editor. Types derived from it use the plain reference editor.
                    If p.PropertyType Is GetType(ActivitySection) Then

                        referenceTypeDefinition = GetType(ProfileSectionActivityReferenceEditorPresenter(Of ))

                    Else

                        referenceTypeDefinition = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ))

                    End If

                    ' For example, a property of type QueryListSection yields
                    ' ProfileSectionPropertyReferenceEditorPresenter(Of QueryListSection).
                    Dim referenceType = referenceTypeDefinition.MakeGenericType(p.PropertyType)

                    ' The second parameter type is the runtime type of sectionProperty, so the
                    ' editor must declare a constructor taking exactly that property class.
                    Dim ctor = referenceType.GetConstructor(BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {GetType(EditorPresenter),
                                                                                 sectionProperty.GetType(),
                                                                                 GetType(Integer)}, Nothing)

                    Dim sectionPropertyEditor = CType(ctor.Invoke(New Object() {Me, sectionProperty, currentWeight}), ProfileSectionPropertyEditorPresenter)

                    Yield sectionPropertyEditor

                End If

            ElseIf sectionProperty.IsMultipleChoiceProperty Then

                Dim editorTypeDefinition = GetType(ProfileSectionPropertyEditorPresenter(Of ))

                Dim propertyUnderlyingType = p.PropertyType
                If propertyUnderlyingType.IsGenericType AndAlso
                    propertyUnderlyingType.GetGenericTypeDefinition() =
                    GetType(Nullable(Of )) Then
                    propertyUnderlyingType = propertyUnderlyingType.GetGenericArguments().First()
                End If

                ' The editor is closed over the declared property type, so an enum property of
                ' type E gets ProfileSectionPropertyEditorPresenter(Of E).
                Dim editorType = editorTypeDefinition.MakeGenericType(p.PropertyType)

                Dim ctor = editorType.GetConstructor(BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {GetType(EditorPresenter),
                                                                                 sectionProperty.GetType(),
                                                                                 GetType(Integer)}, Nothing)

                Dim sectionPropertyEditor = CType(ctor.Invoke(New Object() {Me, sectionProperty, currentWeight}), ProfileSectionPropertyEditorPresenter)

                Yield sectionPropertyEditor

            Else

                Dim propertyValueEditors As IEnumerable(Of ProfileSectionPropertyEditorPresenter)

                ' Any other type is treated as a nested object, and the editors for its own
                ' properties are flattened into this sequence.
                Dim propertyValue = p.GetValue(modelValue)

                ' A nested value of Nothing contributes no editors.
                If propertyValue Is Nothing Then Continue For

                ' weight and currentWeight are local to each call, so weights for nested editors
                ' start again at 0 instead of continuing the outer sequence.
                propertyValueEditors = Me.GetPropertyValueEditors(propertyValue)

                For Each propertyValueEditor In propertyValueEditors

                    Yield propertyValueEditor

                Next

            End If
        Next

    End Function

End Class
