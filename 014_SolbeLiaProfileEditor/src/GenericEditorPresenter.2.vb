' Builds the editor presenters for a profile section's properties by reflection, one for each
' public property that carries IsEditablePropertyAttribute and lacks HideInEditorAttribute. The
' editor class is picked from the property's exact type. Each editor receives this presenter, an
' ordering number from declaration order and any WeightAttribute, and the section's
' ProfileSectionProperty of the same name. A property that is not a simple type, not section-typed
' and not multiple-choice is flattened by passing its current value to GetPropertyValueEditors.
' Being an iterator, the function does no work until it is enumerated, so its exceptions surface
' while the caller walks the sequence.
Imports System.IO
Imports SolbeLia.ObveVik

Public Class GenericEditorPresenter(Of T As ProfileSectionPresenter)
    Inherits EditorPresenter

    ''' <summary>
    ''' The target must be a ProfileSection that exposes a ProfileSectionProperty for each editable
    ''' property; otherwise the first such property throws InvalidOperationException.
    ''' </summary>
    Private Iterator Function Xget_PropertyEditors(targetObject As Object) As IEnumerable(Of ProfileSectionPropertyEditorPresenter)
        Dim propertyItem As ProfileSectionPropertyEditorPresenter
        Dim props = targetObject.GetType().GetProperties()
        ' weight is a running base. An unweighted property takes it as its order and advances it
        ' by 10; a weighted one takes weight + Weight*10 and advances it by 1. Example: unweighted
        ' A gets 0 (weight becomes 10), B with Weight 2 gets 10+20=30 (weight 11), unweighted C
        ' gets 11.
        Dim weight As Integer = 0
        Dim weightedOrder As Integer = 0

        ' Sorting by metadata token gives a repeatable order, since GetProperties returns
        ' properties in no guaranteed order.
        Dim propsOrdered = From p In targetObject.GetType().GetProperties() Order By p.MetadataToken
        Dim attrEditable As IsEditablePropertyAttribute

        For Each prop In propsOrdered
            attrEditable = prop.GetCustomAttributes(GetType(IsEditablePropertyAttribute), True).FirstOrDefault()
            If Not attrEditable Is Nothing AndAlso prop.GetCustomAttributes(GetType(HideInEditorAttribute), True).FirstOrDefault() Is Nothing Then
                Dim wtAttr = CType(prop.GetCustomAttributes(GetType(WeightAttribute), True).FirstOrDefault(), WeightAttribute)

                If wtAttr Is Nothing Then
                    weightedOrder = weight
                    weight += 10
                Else
                    weightedOrder = weight + (wtAttr.Weight * 10)
                    weight += 1
                End If

                Dim sect As ProfileSection = Nothing
                Dim propertyInfo As ProfileSectionProperty = Nothing

                ' Only a ProfileSection can supply property metadata; any other target leaves
                ' propertyInfo Nothing and reaches the throw below.
                If TypeOf targetObject Is ProfileSection Then
                    sect = DirectCast(targetObject, ProfileSection)
                    propertyInfo = sect.Property(prop.Name)
                End If

                If propertyInfo Is Nothing Then
                    Dim msg = String.Format("Section {0} is missing ProFileSectionProperty object for property {1}", targetObject.ToString(), prop.Name)
                    Throw New InvalidOperationException(msg)
                End If

                ' Cases match the exact declared type, so subclasses and Nullable types fall
                ' through to Case Else.
                Select Case prop.PropertyType
                    Case GetType(DirectoryInfo)
                        propertyItem = New ProfileSectionPropertyDirectoryInfoEditorPresenter(Me, CType(propertyInfo, TypedProfileSectionProperty(Of DirectoryInfo)), weightedOrder)
                    Case GetType(FileInfo)
                        propertyItem = New ProfileSectionPropertyFileInfoEditorPresenter(Me, CType(propertyInfo, TypedProfileSectionProperty(Of FileInfo)), weightedOrder)
                    Case GetType(Boolean)
                        propertyItem = New ProfileSectionPropertyEditorPresenter(Of Boolean)(Me, CType(propertyInfo, TypedProfileSectionProperty(Of Boolean)), weightedOrder)
                    Case GetType(String)
                        ' Multiple-choice strings use the generic editor; free strings use the
                        ' string editor, which is multiline when the attribute says so.
                        If propertyInfo.IsMultipleChoiceProperty Then
                            propertyItem = New ProfileSectionPropertyEditorPresenter(Of String)(Me, CType(propertyInfo, TypedProfileSectionProperty(Of String)), weightedOrder)
                        Else
                            propertyItem = New ProfileSectionPropertyStringEditorPresenter(Me, CType(propertyInfo, TypedProfileSectionProperty(Of String)), weightedOrder, attrEditable.IsMultiline)
                        End If
                    Case GetType(Integer)
                        propertyItem = New ProfileSectionPropertyIntegerEditorPresenter(Me, CType(propertyInfo, TypedProfileSectionProperty(Of Integer)), weightedOrder)
                    Case Else
                        If GetType(ProfileSection).IsAssignableFrom(prop.PropertyType) Then
                            ' A parent reference is built as the reference editor over
                            ' ProfileSection itself, through its non-public constructor. Exit
                            ' Select leaves propertyItem set for the Yield below.
                            If prop.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True).Count > 0 Then
                                Dim constParent = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ProfileSection)).GetConstructor(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, New Type() {GetType(EditorPresenter), GetType(ProfileSectionReferenceProperty(Of ProfileSection)), GetType(Integer)}, Nothing)
                                propertyItem = constParent.Invoke(New Object() {Me, propertyInfo, weightedOrder})
                                Exit Select
                            End If

                            Dim generic As Type
                            ' Only a property declared exactly as ActivitySection gets the
                            ' activity reference editor.
                            If prop.PropertyType Is GetType(ActivitySection) Then
                                generic = GetType(ProfileSectionActivityReferenceEditorPresenter(Of ))
                            Else
                                generic = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ))
                            End If
                            Dim assignableGenericDefinition = generic.MakeGenericType(New Type() {prop.PropertyType})
                            ' The non-public constructor is looked up by the runtime type of
                            ' propertyInfo, so the closed editor must declare one that takes that
                            ' property class.
                            Dim constSection = assignableGenericDefinition.GetConstructor(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, New Type() {GetType(EditorPresenter), propertyInfo.[GetType](), GetType(Integer)}, Nothing)
                            propertyItem = constSection.Invoke(New Object() {Me, propertyInfo, weightedOrder})

                        ElseIf propertyInfo.IsMultipleChoiceProperty Then
                            ' A multiple-choice value of any other type gets the generic editor
                            ' closed over the property's declared type.
                            Dim generic = GetType(ProfileSectionPropertyEditorPresenter(Of ))

                            Dim propType = prop.PropertyType
                            If propType.IsGenericType _
                                                AndAlso propType.GetGenericTypeDefinition = GetType(Nullable(Of )) Then
                                propType = propType.GetGenericArguments().First()
                            End If

                            Dim assignableGenericDefinition = generic.MakeGenericType(New Type() {prop.PropertyType})
                            Dim constTuProfileSectionPropertyEditorPresenterype = assignableGenericDefinition.GetConstructor(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance, Nothing, New Type() {GetType(EditorPresenter), propertyInfo.[GetType](), GetType(Integer)}, Nothing)
                            propertyItem = constTuProfileSectionPropertyEditorPresenterype.Invoke(New Object() {Me, propertyInfo, weightedOrder})
                        Else
                            ' Any other value is treated as a nested object whose editors are
                            ' yielded in its place; a Nothing value yields none. Continue For
                            ' skips the final Yield because propertyItem is not set here, though
                            ' weight has already advanced.
                            Dim get_val = prop.GetValue(targetObject)
                            If Not get_val Is Nothing Then
                                For Each itm In Me.GetPropertyValueEditors(get_val)
                                    Yield itm
                                Next
                            End If
                            Continue For
                        End If
                End Select

                Yield propertyItem
            End If
        Next

    End Function

End Class
