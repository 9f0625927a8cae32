Imports System.Activities.Presentation
Imports System.IO
Imports SolbeLia.ObveVik
Imports SolbeLia.Library.Settings

Partial Public Class GenericEditorPresenter(Of T As {ProfileSectionPresenter})
  Inherits EditorPresenter


  ''' <summary>
  ''' Lazy iterator: nothing is inspected or built until the caller enumerates, and every pass
  ''' constructs new presenters. The argument must be a ProfileSection or VariableTargetType; an
  ''' editable property on any other type ends enumeration with an exception.
  ''' </summary>
  Iterator Function GetSectionPropertyEditors(myArg As Object) _
    As IEnumerable(Of ProfileSectionPropertyEditorPresenter)

    Dim myProperty As ProfileSectionPropertyEditorPresenter
    Dim myEditableAttribute As IsEditablePropertyAttribute
    Dim myReferenceEditorConstructor As Reflection.ConstructorInfo
    Dim myReferenceEditor As ProfileSectionPropertyEditorPresenter
    Dim myReferenceEditorPresenterType As Type
    Dim myGenericReferenceEditorPresenterType As Type
    Dim myListEditorPresenterType As Type
    Dim myGenericListEditorPresenterType As Type
    Dim myListEditorConstructor As Reflection.ConstructorInfo
    Dim myListEditor As ProfileSectionPropertyEditorPresenter

    ' Only public properties are examined, and reflection does not guarantee their order, so
    ' callers should not rely on editor order.
    For Each TypeProperty As Reflection.PropertyInfo In myArg.GetType().GetProperties()

      ' Inherited attributes also count, and only the first one found is used, including its
      ' multiline flag.
      myEditableAttribute =
        TypeProperty.GetCustomAttributes(GetType(IsEditablePropertyAttribute), True).FirstOrDefault()

      If myEditableAttribute Is Nothing Then Continue For

      ' These are reset for every property so that a previous iteration's section or property
      ' record never carries over.
      Dim mySection As ProfileSection = Nothing
      Dim mySectionProperty As SectionProperty = Nothing

      If TypeOf myArg Is ObveVik.ProfileSection Then
        mySection = CType(myArg, ObveVik.ProfileSection)
        ' The record is looked up by the CLR property name, so both names must match exactly or
        ' the check below throws.
        mySectionProperty = mySection.Property(TypeProperty.Name)

      ElseIf TypeOf myArg Is VariableTargetType Then
        ' For a variable target, the editors bind to its target section, but the property record
        ' comes from the wrapper itself.
        mySection = CType(myArg, VariableTargetType).Target
        mySectionProperty = CType(myArg, VariableTargetType).Property(TypeProperty.Name)
      End If

      If mySectionProperty Is Nothing Then
        Throw New InvalidOperationException(
          $"Section {mySection.ToString()} is missing ProFileSectionProperty object for property {TypeProperty.Name}"
        )
      End If

      ' Handle specific property types.
      Select Case TypeProperty.PropertyType

        ' Case compares types for equality, so only exact types match here. Subclasses and
        ' Nullable(Of Integer) fall through to the reference and list handling below.
        Case GetType(DirectoryInfo)

          ' The cast fails with an InvalidCastException during enumeration if the record was
          ' declared with a different type argument.
          myProperty =
            New ProfileSectionPropertyDirectoryInfoEditorPresenter(
              Me, CType(mySectionProperty, TypedProfileSectionProperty(Of DirectoryInfo)))

          ' ReSharper disable HeuristicUnreachableCode
          ' Yield the new editor presenter to the enumeration.
          Yield myProperty
          ' ReSharper restore HeuristicUnreachableCode

          Continue For

        Case GetType(FileInfo)

          myProperty =
            New ProfileSectionPropertyFileInfoEditorPresenter(
              Me, CType(mySectionProperty, TypedProfileSectionProperty(Of FileInfo)))

          ' ReSharper disable HeuristicUnreachableCode
          ' Yield the new editor presenter to the enumeration.
          Yield myProperty
          ' ReSharper restore HeuristicUnreachableCode

          Continue For

        Case GetType(Boolean)

          myProperty =
            New ProfileSectionPropertyEditorPresenter(Of Boolean)(
              Me, CType(mySectionProperty, TypedProfileSectionProperty(Of Boolean)))

          ' ReSharper disable HeuristicUnreachableCode
          ' Yield the new editor presenter to the enumeration.
          Yield myProperty
          ' ReSharper restore HeuristicUnreachableCode

          Continue For

        Case GetType(String)

          ' Only the string editor uses the attribute's multiline flag.
          myProperty =
            New ProfileSectionPropertyStringEditorPresenter(
              Me, CType(mySectionProperty, TypedProfileSectionProperty(Of String)), myEditableAttribute.IsMultiline)

          ' ReSharper disable HeuristicUnreachableCode
          ' Yield the new editor presenter to the enumeration.
          Yield myProperty
          ' ReSharper restore HeuristicUnreachableCode

          Continue For

        Case GetType(Integer)

          myProperty =
            New ProfileSectionPropertyIntegerEditorPresenter(
              Me, CType(mySectionProperty, TypedProfileSectionProperty(Of Integer)))

          ' Yield the new editor presenter to the enumeration.
          Yield myProperty
          ' Every typed case skips the checks below, so those checks only see types not listed
          ' above.
          Continue For
      End Select

      ' Is this a direct reference to a ProfileSection object?
      If GetType(ProfileSection).IsAssignableFrom(TypeProperty.PropertyType) Then

        ' Is this a reference to a parent section?
        If TypeProperty.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True).Count > 0 Then

          ' Get the generic parent section reference editor presenter type.
          Dim myParentReferenceEditorPresenterType =
            GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ProfileSection))

          ' Get the generic parent reference editor presenter constructor.
          myReferenceEditorConstructor =
            myParentReferenceEditorPresenterType.GetConstructor(
              Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic,
              Nothing,
            {GetType(EditorPresenter), GetType(ProfileSectionReferenceProperty(Of ProfileSection))},
              Nothing)

          ' Create the editor presenter.
          myReferenceEditor =
            CType(
              myReferenceEditorConstructor.Invoke({Me, mySectionProperty}),
              ProfileSectionPropertyEditorPresenter)

          ' Yield the new editor presenter to the enumeration.
          Yield myReferenceEditor
          Continue For

        Else

          ' This is a reference to another section.
          ' Find the generic type that the editor will manage.
          ' ReSharper disable PossibleNullReferenceException

          If TypeProperty.PropertyType Is GetType(ActivitySection) Then

            ' The comparison is exact, so types derived from ActivitySection get the general
            ' reference editor instead.
            myReferenceEditorPresenterType =
              GetType(ProfileSectionActivityReferenceEditorPresenter(Of ))

          Else
            ' The chosen open type is closed over the property's declared type. Its non-public
            ' constructor must take exactly an EditorPresenter and the record's runtime type.
            myReferenceEditorPresenterType =
              GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ))
          End If

          ' Make the generic type as a reference editor.
          myGenericReferenceEditorPresenterType =
            myReferenceEditorPresenterType.MakeGenericType(TypeProperty.PropertyType)

          ' Get the generic version of the object constructor.
          myReferenceEditorConstructor =
            myGenericReferenceEditorPresenterType.GetConstructor(
              Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic,
              Nothing,
            {GetType(EditorPresenter), mySectionProperty.GetType()}, Nothing)

          ' Create the editor presenter.
          myReferenceEditor =
            CType(myReferenceEditorConstructor.Invoke({Me, mySectionProperty}), ProfileSectionPropertyEditorPresenter)

          ' Yield the new editor presenter to the enumeration.
          Yield myReferenceEditor
          Continue For

          ' ReSharper restore PossibleNullReferenceException
        End If
      Else

        ' Is this is a multi-value property?
        If mySectionProperty.IsMultipleChoiceProperty Then

          ' Get the generic editor presenter type.
          myListEditorPresenterType =
            GetType(ProfileSectionPropertyEditorPresenter(Of ))

          Dim propertyType As Type = TypeProperty.PropertyType

          If propertyType.IsGenericType _
                AndAlso propertyType.GetGenericTypeDefinition() = GetType(Nullable(Of )) Then
            propertyType = propertyType.GetGenericArguments().First()
          End If

          ' Build a generic editor for the type of this property.
          myGenericListEditorPresenterType =
            myListEditorPresenterType.MakeGenericType(TypeProperty.PropertyType)

          ' Get the editor presenter value constructor.
          myListEditorConstructor =
            myGenericListEditorPresenterType.GetConstructor(
              Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic,
              Nothing,
            {GetType(EditorPresenter), mySectionProperty.GetType()}, Nothing)

          ' Make the property editor.
          myListEditor =
            CType(
              myListEditorConstructor.Invoke({Me, mySectionProperty}), ProfileSectionPropertyEditorPresenter)

          ' Yield the new editor presenter to the enumeration.
          Yield myListEditor
          Continue For

        Else
          ' ReSharper disable PossibleNullReferenceException

          Dim myValue = TypeProperty.GetValue(myArg)

          ' A missing nested value adds no editors instead of raising an error; the value is
          ' read at the moment enumeration reaches it.
          If myValue Is Nothing Then
            Continue For
          End If

          ' Get the editors for this property.
          ' ReSharper restore PossibleNullReferenceException
          For Each _
          myEditor As ProfileSectionPropertyEditorPresenter _
          In GetPropertyValueEditors(myValue)
            ' Yield the editor to the enumeration.
            Yield myEditor
          Next

        End If

      End If

    Next

  End Function

End Class
