' Builds the property editors for a profile section by reflecting over its public properties and
' creating one editor presenter for each property marked editable. Each CLR property is paired by
' name with the section's ProfileSectionProperty object. The property's type then decides the
' editor: fixed classes for a few simple types, generic reference editors closed at runtime for
' section-valued properties, a generic choice editor for multiple-choice properties, and recursion
' into the nested object for anything else. Concrete editor presenters only fix the section
' presenter type parameter and inherit this behavior.
Imports System.IO
Imports System.Reflection

Imports SolbeLia.Interfaces
Imports SolbeLia.Library
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Application
Imports SolbeLia.ObveVik

''' <summary>
''' Subclasses only close T over a concrete section presenter type; all editor discovery lives in
''' GetPropertyValueEditors.
''' </summary>
Public Class GenericEditorPresenter(Of T As ProfileSectionPresenter)
  Inherits EditorPresenter

  Public Sub New(section As T,
                 editorClosed As EditorClosedDelegate)
    MyBase.New(section, editorClosed)

  End Sub

  ''' <summary>
  ''' Lazy iterator: nothing runs, including the exception below, until the result is enumerated,
  ''' and each enumeration creates new editor instances. Properties without
  ''' IsEditablePropertyAttribute are skipped, and inherited attributes count.
  ''' </summary>
  Public Iterator Function GetPropertyValueEditors(value As Object) As IEnumerable(Of ProfileSectionPropertyEditorPresenter)
    For Each propertyInfo As PropertyInfo In value.GetType().GetProperties()
      Dim editableAttribute As Object = propertyInfo.GetCustomAttributes(GetType(IsEditablePropertyAttribute), True).FirstOrDefault()
      If editableAttribute IsNot Nothing Then
        Dim section As ProfileSection = Nothing
        Dim sectionProperty As ProfileSectionProperty = Nothing
        ' Only a ProfileSection or a VariableTargetType can supply property objects. Any other
        ' value leaves sectionProperty Nothing and reaches the exception below as soon as it has
        ' an editable property.
        If TypeOf value Is ProfileSection Then
          section = CType(value, ProfileSection)
          sectionProperty = section.[Property](propertyInfo.Name)
        ElseIf TypeOf value Is VariableTargetType Then
          ' For a variable target, the lookup goes through the wrapper, while the exception
          ' message names its Target section.
          section = CType(value, VariableTargetType).Target
          sectionProperty = CType(value, VariableTargetType).[Property](propertyInfo.Name)
        End If
        If sectionProperty Is Nothing Then
          Throw New InvalidOperationException(String.Format("Section {0} is missing ProFileSectionProperty object for property {1}", If(section, value), propertyInfo.Name))
        End If

        ' Exact type checks come first, so a String property flagged as multiple choice still gets
        ' the string editor, not the choice editor. Each CType throws InvalidCastException if the
        ' section property is not the matching typed class.
        Dim propertyType As Type = propertyInfo.PropertyType
        If propertyType = GetType(DirectoryInfo) Then
          Yield New ProfileSectionPropertyDirectoryInfoEditorPresenter(Me, CType(sectionProperty, TypedProfileSectionProperty(Of DirectoryInfo)))
        ElseIf propertyType = GetType(FileInfo) Then
          Yield New ProfileSectionPropertyFileInfoEditorPresenter(Me, CType(sectionProperty, TypedProfileSectionProperty(Of FileInfo)))
        ElseIf propertyType = GetType(Boolean) Then
          Yield New ProfileSectionPropertyEditorPresenter(Of Boolean)(Me, CType(sectionProperty, TypedProfileSectionProperty(Of Boolean)))
        ElseIf propertyType = GetType(String) Then
          Yield New ProfileSectionPropertyStringEditorPresenter(Me, CType(sectionProperty, TypedProfileSectionProperty(Of String)))
        ElseIf propertyType = GetType(Integer) Then
          Yield New ProfileSectionPropertyIntegerEditorPresenter(Me, CType(sectionProperty, TypedProfileSectionProperty(Of Integer)))
        ElseIf GetType(ProfileSection).IsAssignableFrom(propertyInfo.PropertyType) Then
          ' A parent back-reference always uses the editor closed over the ProfileSection base
          ' type, whatever subclass the property declares.
          If propertyInfo.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True).Count() > 0 Then
            Dim referenceType As Type = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ProfileSection))
            ' Looked up as a non-public instance constructor with exactly these parameter types;
            ' if none matches, GetConstructor returns Nothing.
            Dim referenceConstructor As ConstructorInfo = referenceType.GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(EditorPresenter), GetType(ProfileSectionReferenceProperty(Of ProfileSection))}, Nothing)
            Dim referenceEditor As ProfileSectionPropertyEditorPresenter = CType(referenceConstructor.Invoke(New Object() {Me, sectionProperty}), ProfileSectionPropertyEditorPresenter)
            Yield referenceEditor
          Else
            Dim genericType As Type
            ' Is compares exact types, so only properties declared as ActivitySection itself get
            ' the activity editor; its subclasses fall to the general reference editor.
            If propertyInfo.PropertyType Is GetType(ActivitySection) Then
              genericType = GetType(ProfileSectionActivityReferenceEditorPresenter(Of ))
            Else
              genericType = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ))
            End If
            ' For example, a property declared as some ProfileSection subclass S yields
            ' ProfileSectionPropertyReferenceEditorPresenter(Of S).
            Dim editorType As Type = genericType.MakeGenericType(New Type() {propertyInfo.PropertyType})
            ' The second parameter type is the runtime class of sectionProperty, so the editor
            ' must declare a constructor taking that exact class.
            Dim editorConstructor As ConstructorInfo = editorType.GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(EditorPresenter), sectionProperty.GetType()}, Nothing)
            Dim sectionEditor As ProfileSectionPropertyEditorPresenter = CType(editorConstructor.Invoke(New Object() {Me, sectionProperty}), ProfileSectionPropertyEditorPresenter)
            Yield sectionEditor
          End If
        ElseIf sectionProperty.IsMultipleChoiseProperty Then
          Dim choiceGenericType As Type = GetType(ProfileSectionPropertyEditorPresenter(Of ))
          Dim choiceType As Type = choiceGenericType.MakeGenericType(New Type() {propertyInfo.PropertyType})
          Dim choiceConstructor As ConstructorInfo = choiceType.GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, New Type() {GetType(EditorPresenter), sectionProperty.GetType()}, Nothing)
          Dim choiceEditor As ProfileSectionPropertyEditorPresenter = CType(choiceConstructor.Invoke(New Object() {Me, sectionProperty}), ProfileSectionPropertyEditorPresenter)
          Yield choiceEditor
        Else
          ' Any other editable property is treated as a nested object: its own editable properties
          ' are flattened into this sequence, and a Nothing value contributes no editors.
          Dim propertyValue As Object = propertyInfo.GetValue(value)
          If propertyValue IsNot Nothing Then
            For Each valueEditor As ProfileSectionPropertyEditorPresenter In GetPropertyValueEditors(propertyValue)
              Yield valueEditor
            Next
          End If
        End If
      End If
    Next
  End Function

End Class
