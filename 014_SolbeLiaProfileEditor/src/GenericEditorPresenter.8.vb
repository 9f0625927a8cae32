' Builds the editor presenters for a section object by reflecting over its public properties and
' keeping only those marked with IsEditablePropertyAttribute. Each property's descriptor is looked
' up either on a ProfileSection directly or through a VariableTargetType wrapper's Property
' lookup. The declared property type then picks the editor: fixed presenters for directories,
' files, booleans and strings, and reflection-built reference editors for section-typed
' properties. A generic presenter handles multiple-choice properties, and any other value is
' passed to GetPropertyValueEditors. Because this is an iterator, none of this work, nor any
' exception it raises, happens until the caller enumerates the result.
Imports System.Reflection
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik
Public Class GenericEditorPresenter(Of T As ProfileSectionPresenter)
    Inherits EditorPresenter

    Protected Iterator Function GetSectionEditors(section As Object) As IEnumerable(Of ProfileSectionPropertyEditorPresenter)
        For Each pi In section.GetType().GetProperties()
            ' The True argument also finds the attribute when it is declared on an inherited
            ' property.
            Dim attrib = pi.GetCustomAttributes(GetType(IsEditablePropertyAttribute), True).
                        FirstOrDefault()
            If (attrib Is Nothing) Then Continue For
            Dim obj As Object = section
            Dim psd As ProfileSection = Nothing
            Dim psp As ProfileSectionProperty = Nothing
            ' If the section is neither type, psp stays Nothing and the first editable property
            ' throws below.
            If (TypeOf (obj) Is ProfileSection) Then
                psd = CType(obj, ProfileSection)
                psp = psd.Property(pi.Name)
            ElseIf (TypeOf (obj) Is VariableTargetType) Then
                psd = CType(CType(obj, VariableTargetType).Target, ProfileSection)
                psp = CType(obj, VariableTargetType).Property(pi.Name)
            End If
            If (psp Is Nothing) Then
                ' The message names the resolved ProfileSection when there is one, otherwise the
                ' original object.
                Throw New InvalidOperationException(String.Format("Section {0} is missing ProFileSectionProperty object for property {1}", If(CObj(psd), obj).ToString(), pi.Name))
            End If

            Dim propertyType = pi.PropertyType

            If (propertyType Is GetType(System.IO.DirectoryInfo)) Then
                ' Each CType here throws InvalidCastException if the descriptor's runtime type is
                ' not the matching typed property.
                Yield New ProfileSectionPropertyDirectoryInfoEditorPresenter(Me, CType(psp, TypedProfileSectionProperty(Of System.IO.DirectoryInfo)))
            ElseIf (propertyType Is GetType(IO.FileInfo)) Then
                Yield New ProfileSectionPropertyFileInfoEditorPresenter(Me, CType(psp, TypedProfileSectionProperty(Of IO.FileInfo)))
            ElseIf (propertyType Is GetType(Boolean)) Then
                Yield New ProfileSectionPropertyEditorPresenter(Of Boolean)(Me, CType(psp, TypedProfileSectionProperty(Of Boolean)))
            ElseIf (propertyType Is GetType(String)) Then
                Yield New ProfileSectionPropertyStringEditorPresenter(Me, CType(psp, TypedProfileSectionProperty(Of String)))
            ElseIf (GetType(ProfileSection).IsAssignableFrom(pi.PropertyType)) Then
                If (pi.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True).Count > 0) Then
                    Dim editorType As Type = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ProfileSection))
                    ' Parent references always use the editor closed over the ProfileSection base
                    ' type, so psp must fit the parameter type ProfileSectionReferenceProperty(Of
                    ' ProfileSection).
                    Dim editorConstructor = editorType.GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(EditorPresenter), GetType(ProfileSectionReferenceProperty(Of ProfileSection))}, Nothing)
                    Dim editor As ProfileSectionPropertyEditorPresenter = CType(editorConstructor.Invoke({Me, psp}), ProfileSectionPropertyEditorPresenter)
                    Yield editor
                Else

                    Dim editorType As Type
                    ' Only an exact ActivitySection gets the activity editor; for example, that
                    ' property type yields ProfileSectionActivityReferenceEditorPresenter(Of
                    ' ActivitySection), while derived types fall to the general reference editor.
                    If (pi.PropertyType Is GetType(ActivitySection)) Then
                        editorType = GetType(ProfileSectionActivityReferenceEditorPresenter(Of ))
                    Else
                        editorType = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ))
                    End If
                    editorType = editorType.MakeGenericType({pi.PropertyType})
                    ' The non-public constructor is matched on psp's runtime type, so the editor
                    ' type must declare one taking exactly that descriptor type.
                    Dim editorConstructor = editorType.GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(EditorPresenter), psp.GetType()}, Nothing)
                    Dim editor As ProfileSectionPropertyEditorPresenter = CType(editorConstructor.Invoke({Me, psp}), ProfileSectionPropertyEditorPresenter)
                    Yield editor
                End If
            Else
                If (psp.IsMultipleChoiseProperty) Then
                    Dim viewtype As Type = GetType(ProfileSectionPropertyEditorPresenter(Of))
                    Dim t2 = viewtype.MakeGenericType({pi.PropertyType})
                    Dim editorConstructor = t2.GetConstructor(BindingFlags.Instance Or BindingFlags.NonPublic, Nothing, {GetType(EditorPresenter), psp.GetType()}, Nothing)
                    Yield CType(editorConstructor.Invoke({Me, psp}), ProfileSectionPropertyEditorPresenter)
                Else
                    Dim v = pi.GetValue(section)
                    ' A property whose current value is Nothing contributes no editors at all.
                    If (v Is Nothing) Then Continue For
                    For Each rv In GetPropertyValueEditors(v)
                        Yield rv
                    Next
                End If
            End If
        Next
    End Function
End Class
