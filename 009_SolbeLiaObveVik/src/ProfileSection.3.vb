' Provides lazy navigation over a tree of profile sections. It finds sub-sections by reflecting
' over public properties, reads the root's registry of all sections, walks the parent chain, and
' searches children recursively. Every method is an iterator, so no work happens until the caller
' enumerates, and each pass re-reads the current state. The tree searches skip suppressed sections
' together with everything below them.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Reflection
Imports System.Threading
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Common
Imports Newtonsoft.Json.Linq

Namespace SolbeLia.ObveVik
Partial Public MustInherit Class ProfileSection
    Implements IProfileSection

#Region " Enumerators "

    ''' <summary>
    ''' Enumerates all built-in sub-sections exposed as public properties of this section.
    ''' </summary>
    Public Iterator Function EnumerateBuiltinSections() As IEnumerable(Of BuiltinProfileSection)

        ' A property qualifies when its declared type is BuiltinProfileSection or a subtype of it,
        ' and properties holding Nothing are skipped.
        Dim sectionProperties = Me.GetType().
            GetProperties(BindingFlags.Instance Or BindingFlags.Public)

        For Each sectionProperty In sectionProperties

            If GetType(BuiltinProfileSection).IsAssignableFrom(sectionProperty.PropertyType) Then

                Dim subSection = DirectCast(sectionProperty.GetValue(Me), BuiltinProfileSection)

                If subSection IsNot Nothing Then
                    Yield subSection
                End If
            End If
        Next
    End Function

    Public Iterator Function EnumerateSections() As IEnumerable(Of Tuple(Of String, String, ProfileSection))

        ' This reads the root-wide registry, so it returns every registered section and not only
        ' this section's descendants; each result pairs the registration key with the section's
        ' own Id.
        For Each sectionRegistrationKey As String In Me._root._allSections.Keys
            Dim section = DirectCast(Me._root._allSections.Item(sectionRegistrationKey), ProfileSection)
            Yield New Tuple(Of String, String, ProfileSection)(sectionRegistrationKey, section.Id, section)
        Next
    End Function

    ''' <summary>
    ''' Enumerates all ancestors of this section from parent to root.
    ''' </summary>
    Public Iterator Function EnumerateAncestors() As IEnumerable(Of ProfileSection)

        ' Starting from Parent leaves this section out: for root→A→B, calling this on B yields A
        ' and then root.
        Dim ancestor = Parent
        Do While ancestor IsNot Nothing
            Yield ancestor
            ancestor = ancestor.Parent
        Loop
    End Function

    ''' <summary>
    ''' Enumerates this section and all its ancestors from the section itself to root.
    ''' </summary>
    Public Iterator Function EnumerateAncestorsAndSelf() As IEnumerable(Of ProfileSection)

        Dim ancestor = Me
        Do While ancestor IsNot Nothing
            Yield ancestor
            ancestor = ancestor.Parent
        Loop
    End Function

    Public Iterator Function EnumerateAllProperties(cancellationToken As CancellationToken) As IEnumerable(Of ProfileSectionProperty)

        ' Cancellation is checked only between sections, so a section whose properties have
        ' started is finished first, and stopping just ends the sequence without throwing.
        For Each a As ProfileSection In _root._allSections.Values
            If cancellationToken.IsCancellationRequested Then Exit For

            For Each p In a._properties.Values
                Yield p
            Next
        Next
    End Function

    Public Iterator Function EnumerateReferencedSections() As IEnumerable(Of ProfileSection)

        ' Guid-valued properties are treated as references to other sections in the root registry.
        ' The query is deferred, so Count() runs it once and the loop runs it again.
        Dim refs = From p In _properties.Values
                   Where TypeOf (p.Value) Is Guid

        If refs.Count() = 0 Then Return

        For Each r In refs

            ' Guids with no registered section are skipped silently.
            If Not _root._allSections.Contains(r.Value) Then Continue For

            Dim refSect = DirectCast(_root._allSections.Item(r.Value), ProfileSection)

            Yield refSect
        Next
    End Function

#End Region

#Region " Traversers "

    ''' <summary>
    ''' Depth-first, with each parent before its descendants; matching uses runtime type
    ''' assignability to sectionType.
    ''' </summary>
    Public Iterator Function FindChildren(sectionType As Type) As IEnumerable(Of ProfileSection)

        For Each child In Children
            If child.IsSuppressed Then Continue For

            If sectionType.IsAssignableFrom(child.GetType()) Then
                Yield child
            End If

            For Each descendant In child.FindChildren(sectionType)
                Yield descendant
            Next
        Next
    End Function

    Public Iterator Function FindSelfAndChildren(Of T As ProfileSection)(Optional filter As Func(Of T, Boolean) = Nothing) As IEnumerable(Of T)

        ' A suppressed section yields nothing, not even its unsuppressed descendants.
        If Me.IsSuppressed Then Return

        If TypeOf Me Is T AndAlso (filter Is Nothing OrElse filter(DirectCast(Me, T))) Then
            Yield DirectCast(Me, T)
        End If

        For Each descendant In Me.FindChildren(Of T)(filter)
            Yield descendant
        Next
    End Function

    Public Iterator Function FindChildren(Of T As ProfileSection)(Optional filter As Func(Of T, Boolean) = Nothing) As IEnumerable(Of T)

        ' Copying the children to an array first means changes to the collection during lazy
        ' enumeration don't disturb this loop.
        Dim childSections = Me.Children.ToArray()

        For Each child In childSections
            If child.IsSuppressed Then Continue For

            If TypeOf child Is T Then
                Dim typedChild = DirectCast(child, T)
                If filter Is Nothing OrElse filter(typedChild) Then
                    Yield typedChild
                End If
            End If

            ' Recursion continues whether or not the child matched, so matches below non-matching
            ' sections are still found.
            Dim descendants = child.FindChildren(Of T)(filter)

            For Each descendant In descendants
                Yield descendant
            Next
        Next
    End Function

    Public Iterator Function FindDirectChildren(Of T As ProfileSection)(Optional filter As Func(Of T, Boolean) = Nothing) As IEnumerable(Of T)

        Dim childSections = Me.Children.ToArray()

        For Each child In childSections
            ' Only one level is examined, with no recursion.
            If child.IsSuppressed OrElse Not TypeOf child Is T Then Continue For

            Dim typedChild = DirectCast(child, T)
            If filter IsNot Nothing AndAlso Not filter(typedChild) Then Continue For

            Yield typedChild
        Next
    End Function

#End Region

End Class

End Namespace
