' Holds the classifications active for one translation. Each ClassificationSection is wrapped in a
' DynamicClassification that can be switched on or off, while the variable ids of every other
' classification go into a static set. The constructor builds a lookup of every referenced
' variable under the root section. It then calls Init on each wrapper only after all wrappers
' exist, because Init searches the shared wrapper list. Each wrapper precomputes the wrappers and
' variable ids that come with activating it (its ancestor chain) and those that go with removing
' it (its subtree). EnumerateClassifications filters the full list down to the non-dynamic entries
' plus a chosen active set.
Namespace SolbeLia.ObveVik
''' <summary>
''' Runtime container for the active set of classifications during translation. 
''' Useful to add/remove classification dynamically.
''' </summary>
Public Class RuntimeClassifications
    ''' <summary>
    ''' Variable ids from classifications that are not ClassificationSection; they do not change
    ''' with the active dynamic set.
    ''' </summary>
    Private ReadOnly _staticVariableIds As New HashSet(Of String)()
    Private ReadOnly _classifications As IEnumerable(Of ClassificationSectionBase)
    ''' <summary>
    ''' Stays Nothing when no classifications are given, which HasVariable checks for.
    ''' </summary>
    Private ReadOnly _allVariables As Dictionary(Of String, VariableSection)
    Private ReadOnly _dynamicClassifications As New List(Of DynamicClassification)()
    Private _repr As String

    Friend Sub New(ByVal classifications As IEnumerable(Of ClassificationSectionBase))
        _classifications = classifications
        ' Count enumerates the sequence; when it is empty, no wrappers are made and no variable
        ' lookup is built.
        If _classifications.Count > 0 Then
            Dim referencedVariableIds As New HashSet(Of String)
            For Each classification In classifications
                Dim variableIds = classification _
                        .Variables.SelectMany(Function(x) x.GetVariables) _
                        .Select(Function(v) v.Id) _
                        .Distinct()
                ' Only ClassificationSection entries become switchable; every other type adds its
                ' ids to the static set.
                If TypeOf classification Is ClassificationSection Then
                    _dynamicClassifications.Add(New DynamicClassification(Me, CType(classification, ClassificationSection)))
                Else
                    _staticVariableIds.UnionWith(variableIds)
                End If
                referencedVariableIds.UnionWith(variableIds)
            Next
            ' Collects every VariableSection under the root of the first classification whose Id
            ' is referenced; ToDictionary throws if two of them share an Id.
            _allVariables = _classifications.First().RootSection.Variables.FindDescendants (Of VariableSection) _
                                            (Function (s) referencedVariableIds.Contains(s.Id)).ToDictionary (Function (s) s.Id)
        End If
        ' Init runs only after every wrapper is in the list, since it searches that list for
        ' ancestor and descendant wrappers.
        For Each d In _dynamicClassifications
            d.Init()
        Next
    End Sub

    Public ReadOnly Property StaticVariableIds As HashSet(Of String)
        Get
            Return _staticVariableIds
        End Get
    End Property

    ''' <summary>
    ''' The classifications that makes up the current translation.
    ''' An enumerable of either <see cref="FixedClassificationSection"/> or 
    ''' <see cref="ClassificationSection"/> types.
    ''' </summary>

    Public ReadOnly Property Classifications As IEnumerable(Of ClassificationSectionBase)


        Get
            Return _classifications
        End Get
    End Property

    Public ReadOnly Property DynamicClassifications As List(Of DynamicClassification)
        Get
            Return _dynamicClassifications
        End Get
    End Property

    ''' <summary>
    ''' Returns true if parts classified into the active
    ''' classifications possess the specified variable
    ''' </summary>
    Public Function HasVariable(ByVal variableRef As String) As Boolean
        Return _allVariables IsNot Nothing AndAlso _allVariables.ContainsKey(variableRef)
    End Function

    Public Function Variable(ByVal variableRef As String) As VariableSection
        ' Throws for an unknown variableRef, so callers should check HasVariable first.
        Return _allVariables(variableRef)
    End Function

    Public Overrides Function ToString() As String
        ' Built once and cached, so later calls return the first result.
        If _repr Is Nothing Then
            Dim s = New System.Text.StringBuilder()
            For Each c In _classifications
                If TypeOf c Is FixedClassificationSection Then
                    ' Fixed entries use their type name cut before "Classification", and other
                    ' entries use their Name in brackets, so a PartsClassificationSection followed
                    ' by a dynamic entry named Steel gives "Parts, [Steel]".
                    Dim j = c.GetType().Name.IndexOf("Classification")
                    s.Append(c.GetType().Name.Substring(0, j))
                Else
                    s.Append("[")
                    s.Append(c.Name)
                    s.Append("]")
                End If
                ' The separator is left out only after the instance that is last in the sequence.
                If Not c Is _classifications.Last() Then s.Append(", ")
            Next
            _repr = s.ToString()
        End If
        Return _repr
    End Function

    ''' <summary>
    ''' Returns the combined names of static classifications
    ''' </summary>
    Public Function GetClassificationNames() As String
        Dim s = New System.Text.StringBuilder()
        For Each c In _classifications
            If TypeOf c Is FixedClassificationSection Then
                ' Uses the same name cut as ToString, but skips dynamic entries and joins the
                ' names with no separator.
                Dim j = c.GetType().Name.IndexOf("Classification")
                s.Append(c.GetType().Name.Substring(0, j))
            End If
        Next
        Return s.ToString()
    End Function

    ''' <summary>
    ''' Enumerate classifications starting with static classificaitons followed by active 
    ''' dynamic classifications.
    ''' </summary>
    Public Iterator Function EnumerateClassifications(ByVal activeClassifications As IEnumerable(Of DynamicClassification)) As IEnumerable(Of ClassificationSectionBase)
        ' Output keeps the order of Classifications: fixed entries always appear, and others only
        ' when some active wrapper holds that same instance.
        Dim sorted As IEnumerable(Of ClassificationSectionBase) = activeClassifications.Select(Function(a) a.Classification)
        For Each c In _classifications
            If TypeOf c Is FixedClassificationSection Then
                Yield c
                Continue For
            End If
            If sorted.Contains(c) Then
                Yield c
                Continue For
            End If
        Next
    End Function

End Class

''' <remarks>
''' This class is not thread-safe
''' </remarks>
Public Class DynamicClassification

    ''' <summary>
    ''' The owning container, whose DynamicClassifications list Init searches.
    ''' </summary>
    Private ReadOnly _classifications As RuntimeClassifications
    Private ReadOnly _classificationsToAdd As New List(Of DynamicClassification)()
    Private ReadOnly _classificationsToRemove As New List(Of DynamicClassification)()
    Private _variablesToRemove As HashSet(Of String)
    Private _variablesToAdd As HashSet(Of String)
    ''' <summary>
    ''' Filled by Init, so RefersTo needs Init to have run first.
    ''' </summary>
    Private _referencedParameterPaths As HashSet(Of String)

    Friend Sub New(ByVal classifications As RuntimeClassifications, ByVal classification As ClassificationSection)
        _classifications = classifications
        _classification = classification
    End Sub

    ''' <summary>
    ''' Must run after being added to the _classifications list
    ''' </summary>
    Friend Sub Init()
        _referencedParameterPaths = New HashSet(Of String) _
                (_classification.ResolveReferencedParameterPaths())

        Dim rootSection = _classification.RootSection
        Dim rootSectionVariables = rootSection.Variables

        _variablesToRemove = New HashSet(Of String)

        ' Recursive lambda that visits this classification and every nested
        ' ClassificationSectionBase below it, collecting their wrappers (this one included) and
        ' their variable ids as things to remove.
        Dim cleanup As Action(Of ClassificationSectionBase) = Sub (c)
                                      _classificationsToRemove.AddRange(_classifications.DynamicClassifications.Where(Function (x) x.Classification Is c))
                                      _variablesToRemove.UnionWith(c.Variables.SelectMany(Function(x) x.GetVariables()).Select(Function(v) v.Id).Distinct())
                                      For Each child In c.FindChildren(Of ClassificationSectionBase)(Nothing)
                                          cleanup(child)
                                      Next
                                  End Sub

        cleanup(_classification)


        ' Walks up through ClassificationSection parents and stops at the first parent of another
        ' type, so activating a child also brings in its ancestors' variables and wrappers.
        _variablesToAdd = New HashSet(Of String)
        Dim active = _classification
        While(Not active Is Nothing)
            _variablesToAdd.UnionWith(active.Variables.SelectMany(Function (x) x.GetVariables()).Select(Function (v) v.Id).Distinct())
            _classificationsToAdd.AddRange(_classifications.DynamicClassifications.Where(Function (x) x.Classification Is active))
            active = TryCast(active.Parent, ClassificationSection)
        End While
    End Sub

    Private ReadOnly _classification As ClassificationSection

    Public ReadOnly Property Classification As ClassificationSection
        Get
            Return _classification
        End Get
    End Property

    Public ReadOnly Property ClassificationsToAdd As IEnumerable(Of DynamicClassification)
        Get
            Return _classificationsToAdd
        End Get
    End Property

    ''' <summary>
    ''' Any other classifications that also need to be removed with this classification.
    ''' A child classification cannot exist if its parent classification is removed
    ''' </summary>
    Public ReadOnly Property ClassificationsToRemove As IEnumerable(Of DynamicClassification)
        Get
            Return _classificationsToRemove
        End Get
    End Property

    ''' <summary>
    ''' Returns a collection of variables referenced in this classification and its children.
    ''' Also, returns the variables referenced by any other classifications that is a child
    ''' of this classification.
    ''' </summary>
    Public ReadOnly Property VariablesToRemove As HashSet(Of String)
        Get
            Return _variablesToRemove
        End Get
    End Property

    Public ReadOnly Property VariablesToAdd As HashSet(Of String)
        Get
            Return _variablesToAdd
        End Get
    End Property

    ''' <summary>
    ''' Default property, so a wrapper can be indexed with a parameter path to test whether its
    ''' classification refers to that path.
    ''' </summary>
    Default Public ReadOnly Property RefersTo(ByVal parameterPath As String) As Boolean
        Get
            Return _referencedParameterPaths.Contains(parameterPath)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return _classification.Name
    End Function

End Class


End Namespace
