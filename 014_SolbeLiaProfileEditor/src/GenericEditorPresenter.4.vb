Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Reflection
Imports SolbeLia.ObveVik

Partial Public Class GenericEditorPresenter(Of T As ProfileSectionPresenter)

    Inherits EditorPresenter

    ''' <summary>
    ''' Returns the property value editors for the editable properties of a section or variable target
    ''' </summary>
    Public Shared Iterator Function BuildPropertyValueEditors(obj As Object, editor As EditorPresenter) As IEnumerable(Of ProfileSectionPropertyEditorPresenter)
        ' Interesting design here...
        ' 1) Using reflection we do not need to manually track changes to Profile.Prooperty classes.
        '    A. This saves us the need to duplicate properties...
        '    B. Makes the system more maintainable as a whole. 
        Dim properties = obj.GetType().GetProperties()
        ' This is an iterator, so the ordering, lookups and exceptions below happen only when
        ' the result is enumerated.
        Dim totalWeight As Integer = 0
        Dim groupWeight As Integer = 0
        ' Every public property is passed to GetPropertyAttribute for sorting, including the
        ' ones skipped below as not editable.
        Dim propertyList = From p In obj.GetType().GetProperties() Order By GetPropertyAttribute(p).Weight

        For Each prop As PropertyInfo In propertyList
            ' Find the PropertyAttribute for this property
            Dim propertyAttribute As IsEditablePropertyAttribute = prop.GetCustomAttributes(GetType(IsEditablePropertyAttribute), True).FirstOrDefault

            ' Properties without IsEditablePropertyAttribute yield no editor and leave the
            ' weight counters unchanged.
            If propertyAttribute Is Nothing Then
            Else
                ' Grab it's index
                Dim weightAttribute As WeightAttribute = prop.GetCustomAttributes(GetType(WeightAttribute), True).FirstOrDefault

                ' An unweighted property takes the running total, which then moves on by 10. A
                ' weighted one adds Weight times 10 to the total, which moves on by 1.
                ' Example: two unweighted properties get 0 and 10, and a following Weight 2
                ' property gets 20 + 20 = 40.
                If weightAttribute Is Nothing Then
                    groupWeight = totalWeight
                    totalWeight += 10
                Else
                    groupWeight = totalWeight + (weightAttribute.Weight * 10)
                    totalWeight += 1
                End If

                Dim editableSection As ProfileSection = Nothing
                Dim editableProperty As ProfileSectionProperty = Nothing

                ' For a variable target, the section is its Target, used only in the error
                ' message. The property itself comes from the variable target.
                If TypeOf obj Is ProfileSection Then
                    editableSection = CType(obj, ProfileSection)
                    editableProperty = editableSection.Property(prop.Name)
                ElseIf TypeOf obj Is VariableTargetType Then
                    editableSection = CType(obj, VariableTargetType).Target
                    editableProperty = CType(obj, VariableTargetType).Property(prop.Name)
                Else
                    ' Only support sections and variable targets right now
                End If

                ' Each editable property must have a matching ProfileSectionProperty. An
                ' object of any other type also ends up here.
                If editableProperty Is Nothing Then
                    Throw New InvalidOperationException($"Section {editableSection?.ToString()} is missing ProFileSectionProperty object for property {prop.Name}")
                End If

                ' Based on the type of value in the property's type, we 
                ' return the appropriate value editor as our internal
                ' code treats each type of Value as unique, and not
                ' as one generic type

                Select Case prop.PropertyType


                    ' Matching compares type identity, so subclasses and Nullable types fall
                    ' through to Case Else.
                    Case GetType(DirectoryInfo)
                        Yield New ProfileSectionPropertyDirectoryInfoEditorPresenter(editor, editableProperty, groupWeight)
                    Case GetType(FileInfo)
                        Yield New ProfileSectionPropertyFileInfoEditorPresenter(editor, editableProperty, groupWeight)
                    Case GetType(Boolean)
                        Yield New ProfileSectionPropertyEditorPresenter(Of Boolean)(editor, editableProperty, groupWeight)
                    Case GetType(String)
                        ' Only string editors take the multiline flag from the attribute.
                        Yield New ProfileSectionPropertyStringEditorPresenter(editor, editableProperty, groupWeight, propertyAttribute.IsMultiline)
                    Case Is = GetType(Integer)
                        Yield New ProfileSectionPropertyIntegerEditorPresenter(editor, editableProperty, groupWeight)

                    Case Else
                        ' Section-typed values get reference editors built by reflection,
                        ' because the generic argument is only known at run time.
                        If GetType(ProfileSection).IsAssignableFrom(prop.PropertyType) Then
                            ' This value is a section itself. Wrap in the appropriate reference property
                            ' We have to create the Reference editor manually, based on the parent section type, and the type of reference property provided below

                            If prop.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True).Count > 0 Then

                                ' Parent references are always closed over ProfileSection,
                                ' whatever the property's declared section type. They need a
                                ' non-public constructor taking
                                ' ProfileSectionReferenceProperty(Of ProfileSection).
                                Dim refType = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ProfileSection))

                                Dim constructorMethod = refType _
                                                    .GetConstructor(
                                                    Reflection.BindingFlags.NonPublic Or
                                                    Reflection.BindingFlags.Instance,
                                                    Nothing,
                                                    {GetType(EditorPresenter),
                                                    GetType(ProfileSectionReferenceProperty(Of ProfileSection)),
                                                    GetType(Integer)}, Nothing)

                                Dim editorInstance As ProfileSectionPropertyEditorPresenter = constructorMethod.Invoke(
                                {editor, editableProperty, groupWeight})
                                Yield editorInstance
                            Else

                                ' This value is a section itself. Wrap in the appropriate reference property
                                ' We have to create the Reference editor manually, based on the parent section type, and the type of reference property provided below
                                Dim refType As Type

                                ' Only the exact ActivitySection type gets the activity
                                ' reference editor. Subclasses get the plain reference editor.
                                If prop.PropertyType Is GetType(ActivitySection) Then
                                    refType = GetType(ProfileSectionActivityReferenceEditorPresenter(Of ))
                                Else
                                    refType = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ))
                                End If

                                Dim refTypeEditor = refType.MakeGenericType(prop.PropertyType)
                                ' The constructor is looked up by the runtime type of
                                ' editableProperty, not by a fixed parameter type.
                                Dim constructorMethod = refTypeEditor _
                                        .GetConstructor(
                                                Reflection.BindingFlags.NonPublic Or
                                                Reflection.BindingFlags.Instance,
                                                    Nothing,
                                                    {GetType(EditorPresenter),
                                                    editableProperty.GetType(),
                                                    GetType(Integer)}, Nothing)

                                Dim editorInstance As ProfileSectionPropertyEditorPresenter = constructorMethod.Invoke(
                                        {editor, editableProperty, groupWeight})

                                Yield editorInstance
                            End If
                        ElseIf editableProperty.IsMultipleChoiceProperty Then

                            ' Multiple-choice values get the generic editor closed over the
                            ' property's type, constructed by reflection like the reference
                            ' editors.
                            Dim refType As Type = GetType(ProfileSectionPropertyEditorPresenter(Of ))
                            Dim propertyType As Type = prop.PropertyType
                            If propertyType.IsGenericType AndAlso propertyType.GetGenericTypeDefinition() = GetType(Nullable(Of )) Then
                                propertyType = propertyType.GetGenericArguments().First()
                            End If

                            Dim refTypeEditor = refType.MakeGenericType(prop.PropertyType)
                            Dim constructorMethod = refTypeEditor _
                                    .GetConstructor(
                                            Reflection.BindingFlags.NonPublic Or
                                            Reflection.BindingFlags.Instance,
                                                Nothing,
                                                {GetType(EditorPresenter),
                                                editableProperty.GetType(),
                                                GetType(Integer)}, Nothing)

                            Dim editorInstance As ProfileSectionPropertyEditorPresenter = constructorMethod.Invoke(
                                    {editor, editableProperty, groupWeight})

                            Yield editorInstance

                        Else
                            ' Get value assignable sections, calling the appropriate
                            ' section value presenter to provide editing for sub
                            ' sections for this value
                            Dim propertyValue = prop.GetValue(obj)

                            ' Any other value is treated as a nested object, and its editors
                            ' are yielded inline in this sequence. A Nothing value adds no
                            ' editors.
                            If propertyValue IsNot Nothing Then
                                For Each element As ProfileSectionPropertyEditorPresenter In
                                    editor.GetPropertyValueEditors(propertyValue)
                                    Yield element
                                Next
                            End If
                        End If


                End Select
            End If
        Next

    End Function

End Class
