' Builds editor presenters for an object's editable properties by reflecting over its public
' properties and choosing one presenter type per property. Each property is matched to its
' ProfileSectionProperty, and an ordering weight is computed as the loop goes. Section-typed
' properties are handled through generic presenter types built at runtime, and other non-null
' values are walked recursively. The classes at the end add no members; each only fixes the type
' argument of a generic base presenter.
Imports System.IO
Imports System.Reflection
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities.Design
Imports SolbeLia.ObveVik.Extensions
Imports pe = SolbeLia.ObveVik.Activities.Presenters

Public Class GenericEditorPresenter(Of T As ProfileSectionPresenter)
    Inherits EditorPresenter

    ''' <summary>
    ''' Yields presenters lazily, so lookups and exceptions happen while the caller enumerates. Only
    ''' properties carrying IsEditablePropertyAttribute, including inherited ones, produce anything.
    ''' </summary>
    Public Iterator Function GetPropertyValueEditors(value As Object) As IEnumerable(Of ProfileSectionPropertyEditorPresenter)

        Dim i As Integer = 0

        For Each p As PropertyInfo In value.GetType().GetProperties()

            Dim pa As IsEditablePropertyAttribute = p.GetCustomAttributes(GetType(IsEditablePropertyAttribute), True).FirstOrDefault()

            If pa Is Nothing Then Continue For

            Dim wa As WeightAttribute = p.GetCustomAttributes(GetType(WeightAttribute), True).FirstOrDefault()
            ' Unweighted properties take the running counter and advance it by 10, while weighted
            ' ones add Weight*10 and advance it by 1. For example, an unweighted property gets 0
            ' and i becomes 10, then Weight 2 gets 10+20=30 and i becomes 11. The counter is
            ' local, so a recursive call restarts at 0.
            Dim wi As Integer = 0
            If wa Is Nothing Then
                wi = i
                i += 10
            Else
                wi = i + (wa.Weight * 10)
                i += 1
            End If

            Dim ps As ObveVik.ProfileSection = Nothing


            Dim pp As ProfileSectionProperty = Nothing

            ' The property object is found by the reflected property's name. For a
            ' VariableTargetType, its Target is used only to name the section in the error
            ' message.
            If TypeOf value Is ObveVik.ProfileSection Then

                ps = DirectCast(value, ObveVik.ProfileSection)
                pp = ps.Property(p.Name)

            ElseIf TypeOf value Is ObveVik.VariableTargetType Then

                ps = DirectCast(value, ObveVik.VariableTargetType).Target
                pp = DirectCast(value, ObveVik.VariableTargetType).Property(p.Name)

            End If

            ' Reached when the value is neither supported type or has no property object for that
            ' name. The exception surfaces during enumeration, not when the method is called.
            If pp Is Nothing Then

                Throw New InvalidOperationException(String.Format("Section {0} is missing ProFileSectionProperty object for property {1}", If(ps IsNot Nothing, ps.ToString, value.ToString), p.Name))

            End If

            Dim c As ProfileSectionPropertyEditorPresenter
            Dim pt = p.PropertyType

            If pt = GetType(DirectoryInfo) Then

                c = New ProfileSectionPropertyDirectoryInfoEditorPresenter(Me, pp, wi)
                Yield c

            ElseIf pt = GetType(FileInfo) Then

                c = New ProfileSectionPropertyFileInfoEditorPresenter(Me, pp, wi)
                Yield c

            ElseIf pt = GetType(Boolean) Then

                c = New ProfileSectionPropertyEditorPresenter(Of Boolean)(Me, pp, wi)
                Yield c

            ElseIf pt = GetType(String) Then

                c = New ProfileSectionPropertyStringEditorPresenter(Me, pp, wi, pa.IsMultiline)
                Yield c

            ElseIf pt = GetType(Integer) Then

                c = New ProfileSectionPropertyIntegerEditorPresenter(Me, pp, wi)
                Yield c

            ElseIf GetType(ProfileSection).IsAssignableFrom(p.PropertyType) Then

                ' Parent references always use the presenter closed over the base ProfileSection.
                ' Its non-public constructor is matched exactly on (EditorPresenter,
                ' ProfileSectionReferenceProperty(Of ProfileSection), Integer).
                If p.GetCustomAttributes(GetType(IsParentSectionReferenceAttribute), True).Count > 0 Then

                    Dim psepc As Type = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ProfileSection))
                    Dim pr = psepc.GetConstructor(BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {GetType(EditorPresenter), GetType(ProfileSectionReferenceProperty(Of ProfileSection)), GetType(Integer)}, Nothing)
                    c = DirectCast(pr.Invoke(New Object() {Me, pp, wi}), ProfileSectionPropertyEditorPresenter)
                    Yield c

                Else

                    Dim psepc As Type

                    ' This is an exact type test, so subclasses of ActivitySection fall through to
                    ' the general reference presenter.
                    If p.PropertyType Is GetType(ActivitySection) Then

                        psepc = GetType(ProfileSectionActivityReferenceEditorPresenter(Of ))

                    Else

                        psepc = GetType(ProfileSectionPropertyReferenceEditorPresenter(Of ))

                    End If

                    Dim psepcg As Type = psepc.MakeGenericType(New Type() {p.PropertyType})
                    ' The second constructor parameter is matched against pp's runtime type, so
                    ' the property object's concrete class must equal the constructor's declared
                    ' parameter type.
                    Dim ci As ConstructorInfo = psepcg.GetConstructor(BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {GetType(EditorPresenter), pp.GetType(), GetType(Integer)}, Nothing)
                    c = DirectCast(ci.Invoke(New Object() {Me, pp, wi}), ProfileSectionPropertyEditorPresenter)
                    Yield c

                End If

            ElseIf pp.IsMultipleChoiceProperty Then

                Dim psepc As Type = GetType(ProfileSectionPropertyEditorPresenter(Of ))
                Dim et = p.PropertyType

                If et.IsGenericType AndAlso (et.GetGenericTypeDefinition = GetType(Nullable(Of ))) Then

                    et = et.GetGenericArguments.First

                End If

                ' The generic argument is the declared property type, so a Nullable property
                ' produces a presenter closed over Nullable(Of X).
                Dim psepcg As Type = psepc.MakeGenericType(New Type() {p.PropertyType})
                Dim ci As ConstructorInfo = psepcg.GetConstructor(BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {GetType(EditorPresenter), pp.GetType(), GetType(Integer)}, Nothing)
                c = DirectCast(ci.Invoke(New Object() {Me, pp, wi}), ProfileSectionPropertyEditorPresenter)
                Yield c

            Else

                ' Any other property type is treated as a nested container. Its value is read and
                ' its own editable properties are yielded in place, and a Nothing value
                ' contributes nothing.
                Dim v = p.GetValue(value)

                If v Is Nothing Then Continue For

                For Each c In Me.GetPropertyValueEditors(v)

                    Yield c

                Next

            End If

        Next


    End Function

End Class

''' <summary>
''' Binds the generic presenter to the database connection section presenter.
''' </summary>
Public Class DatabaseConnectionEditorPresenter
    Inherits GenericEditorPresenter(Of DatabaseConnectionSectionPresenter)

End Class

Public Class HttpConnectionEditorPresenter
    Inherits GenericEditorPresenter(Of HttpConnectionSectionPresenter)

End Class

''' <summary>
''' List editors for three section kinds, each only supplying the element section type.
''' </summary>
Public Class JsonHttpListEditorPresenter
    Inherits ListEditorPresenter(Of SolbeLia.ObveVik.JsonHttpListSection)

End Class

Public Class QueryListEditorPresenter
    Inherits ListEditorPresenter(Of SolbeLia.ObveVik.QueryListSection)

End Class

Public Class TextFileListEditorPresenter
    Inherits ListEditorPresenter(Of SolbeLia.ObveVik.TextFileSection)

End Class
