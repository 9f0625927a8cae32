' Wraps one variable definition element of a profile and keeps typed objects for its type, default
' value, validations and targets in fields that mirror the element's children. CreateChildren
' parses the XML into those fields. Each property setter rewrites the matching XML children before
' it updates its field, so the XML and the typed fields stay in step. When the primary, secondary
' or legacy targets change, ResolveAllTargets rebuilds the combined target list. The resolver
' methods follow target references from variable to variable through Root.Variables, and the
' lookups over Root.Modes find where this variable's Id is used.
Imports System.Globalization
Imports System.Xml.Linq
Imports <xmlns:var="http://schemas.vendor.example/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

''' <summary>
''' Represents a variable section element of a <see cref="SolbeLia.ObveVik.Profile"/>.
''' </summary>
Public Class VariableSection
    Inherits XmlElementSection

    ''' <summary>
    ''' Typed caches of the element's children. CreateChildren fills each one from the XML, and the
    ''' matching property setter updates it after rewriting the XML.
    ''' </summary>
    Private _variableType As VariableType
    Private _defaultValueType As DefaultValueType
    Private _validations As IEnumerable(Of VariableValidationType)
    Private _primaryTarget As PrimaryTarget
    Private _secondaryTargets As IEnumerable(Of SecondaryTarget)
    Private _legacyDatas As IEnumerable(Of LegacyData)
    ''' <summary>
    ''' Derived list holding the primary, secondary and legacy targets in that order. It is rebuilt
    ''' by ResolveAllTargets and never written from outside.
    ''' </summary>
    Private _allTargets As IEnumerable(Of VariableTarget)

#Region " CONSTRUCTOR "

    Public Sub New(ByVal parent As DefaultVariableGroupSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal parent As UserVariableGroupSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal parent As VariableGroupSection, ByVal e As XElement)
        MyBase.New(parent, e)
    End Sub

    Public Sub New(ByVal parent As ProfileSection, ByVal e As XElement)
        MyBase.New(parent, e)
    End Sub

    ''' <summary>
    ''' A section built without an element gets one from CreateElement, so CreateChildren is called
    ''' here to fill the typed fields from that template.
    ''' </summary>
    Public Sub New(ByVal parent As ProfileSection)
        MyBase.New(parent)
        CreateChildren()
    End Sub

#End Region

#Region " PUBLIC PROPERTIES "

    ''' <summary>
    ''' Determines whether this variable is unused by the mode.
    ''' </summary>
    Public ReadOnly Property IsUnused As Boolean
        Get
            ' Searches every descendant Variable element under the profile's modes, at any depth,
            ' for a VariableRef equal to this Id. The variable counts as unused only when no such
            ' reference exists.
            Dim varRefElements = From e In Root.Profile.Modes...<var:Variable>
                                 Where e.@VariableRef = [Id]
                                 Select e
            Return varRefElements.Count = 0
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the tooltip of this variable.
    ''' </summary>
    Public Property Description As String
        Get
            Return Element.@Description
        End Get
        Set(value As String)
            Element.@Description = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the name of this variable.
    ''' </summary>
    Public Property Name As String
        Get
            Return Element.@Name
        End Get
        Set(value As String)
            ' The attribute is written only when the new value differs, so assigning the current
            ' name leaves the element untouched.
            If value <> Element.@Name Then
                Element.@Name = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether this variable should be read-only in the variable editor.
    ''' </summary>
    Public Property IsReadOnly As Boolean
        Get
            ' A missing or empty attribute reads as False. Any text that Boolean.TryParse rejects
            ' also reads as False, because the failed parse leaves b at False. For example, "yes"
            ' gives False, while "true" or "True" gives True.
            Dim str = Element.@IsReadOnly
            If String.IsNullOrEmpty(str) Then
                Return False
            Else
                Dim b = False
                Boolean.TryParse(str, b)
                Return b
            End If
        End Get
        Set(value As Boolean)
            ' Written with invariant culture, so the stored text is always "True" or "False" and
            ' parses back the same way.
            Element.@IsReadOnly = value.ToString(CultureInfo.InvariantCulture)
        End Set
    End Property

    Public ReadOnly Property VariableInputSections As IEnumerable(Of VariableInputSection)
        Get
            Dim results = New List(Of VariableInputSection)
            ' The lambda calls itself through this variable, so the variable is declared before it
            ' is assigned. It visits every section below Root.Modes depth first.
            Dim act As Action(Of ProfileSection)
            act =
                Sub(section)
                    For Each s In section.Children
                        ' The type test is exact, so sections of a type derived from
                        ' VariableInputSection are not collected.
                        If s.GetType Is GetType(VariableInputSection) Then
                            Dim i = DirectCast(s, VariableInputSection)
                            If i.VariableRef = [Id] Then
                                results.Add(i)
                            End If
                        End If
                        ' Recursion continues into every child, matched or not, so inputs nested
                        ' below other inputs are found too.
                        act(s)
                    Next
                End Sub
            act(Root.Modes)
            Return results
        End Get
    End Property

#End Region

#Region " PROPERTIES "

    Public Property VariableType As VariableType
        Get
            Return _variableType
        End Get
        Set(value As VariableType)
            ' The VariableType container must already exist; CreateChildren and the template from
            ' CreateElement both provide it. Its old content is removed and replaced by the new
            ' type's XML.
            Dim container = Element.<var:VariableType>.FirstOrDefault
            container.Elements.Remove()
            Try
                container.Add(value.ToXml)
            Catch ex As Exception
                Throw
            End Try
            ' The field is updated only after the XML was changed, so an exception from ToXml
            ' leaves the previous typed value in the field.
            _variableType = value
        End Set
    End Property

    Public Property DefaultValueType As DefaultValueType
        Get
            Return _defaultValueType
        End Get
        Set(value As DefaultValueType)
            Dim container = Element.<var:DefaultValue>.FirstOrDefault
            container.Elements.Remove()
            ' Passing Nothing clears the container and stores Nothing as the default value,
            ' leaving an empty DefaultValue element.
            If value IsNot Nothing Then
                Try
                    container.Add(value.ToXml)
                Catch ex As Exception
                    Throw
                End Try
            End If
            _defaultValueType = value
        End Set
    End Property

    Public Property Validations As IEnumerable(Of VariableValidationType)
        Get
            Return _validations
        End Get
        Set(value As IEnumerable(Of VariableValidationType))
            Dim container = Element.<var:Validation>.FirstOrDefault
            container.Elements.Remove()
            For Each v In value
                container.Add(v.Element)
            Next
            ' The given sequence itself is stored, so the getter returns the same object the
            ' caller passed in.
            _validations = value
        End Set
    End Property

    Public Property PrimaryTarget As PrimaryTarget
        Get
            Return _primaryTarget
        End Get
        Set(value As PrimaryTarget)
            ' First requires an existing PrimaryTarget element. ReplaceWith swaps it in place, so
            ' it keeps its position among the siblings.
            Dim existingElement = Element.<var:PrimaryTarget>.First
            existingElement.ReplaceWith(value.Element)
            _primaryTarget = value
            Me.ResolveAllTargets()
        End Set
    End Property

    Public Property SecondaryTargets As IEnumerable(Of SecondaryTarget)
        Get
            Return _secondaryTargets
        End Get
        Set(value As IEnumerable(Of SecondaryTarget))
            ' Remove all SecondaryTargets & LegacyDatas
            Dim existingSecondaries = Element.<var:SecondaryTarget>
            Dim existingLegacies = Element.<var:LegacyData>.ToList()
            ' The legacy elements were copied with ToList, so they stay available after being
            ' detached and are appended again below, after the new secondary targets. The old
            ' secondaries are removed without being kept.
            existingSecondaries.Remove()
            existingLegacies.Remove()
            ' Add the new SecondaryTargets
            For Each st In value
                Element.Add(st.Element)
            Next
            ' Preserve the legacies
            Element.Add(existingLegacies)
            _secondaryTargets = value
            Me.ResolveAllTargets()
        End Set
    End Property

    Public Property LegacyDatas As IEnumerable(Of LegacyData)
        Get
            Return _legacyDatas
        End Get
        Set(value As IEnumerable(Of LegacyData))
            Dim existingData = Element.<var:LegacyData>
            existingData.Remove()
            For Each v In value
                Element.Add(v.Element)
            Next
            _legacyDatas = value
            ' The new LegacyData elements are appended at the end of the element, and AllTargets
            ' is rebuilt to include them.
            Me.ResolveAllTargets()
        End Set
    End Property

    Public ReadOnly Property AllTargets As IEnumerable(Of VariableTarget)
        Get
            Return _allTargets
        End Get
    End Property

#End Region

#Region " METHODS "

    ''' <summary>
    ''' Collects the concrete value sources from the primary target and the legacy datas, replacing
    ''' each reference to another variable with that variable's own sources. Example: the primary
    ''' target references variable B, whose primary target is custom property P, and this variable
    ''' has a non-reference legacy data L. The result is P, then B's resolved legacy sources, then
    ''' L. A reference to an Id not found in Root.Variables contributes nothing.
    ''' </summary>
    Public Function ResolveValueSources() As IEnumerable(Of VariableTargetType)
        Dim results As New List(Of VariableTargetType)
        If TypeOf PrimaryTarget.TargetType Is ReferencedVariableVariableTargetType Then
            Dim rv = DirectCast(PrimaryTarget.TargetType, ReferencedVariableVariableTargetType)
            Dim v = DirectCast(Root.Variables.FindChild(rv.VariableRef), VariableSection)
            If v IsNot Nothing Then
                results.AddRange(v.ResolveValueSources())
            End If
        Else
            results.Add(PrimaryTarget.TargetType)
        End If
        For Each ld In LegacyDatas
            If TypeOf ld.TargetType Is ReferencedVariableVariableTargetType Then
                Dim rv = DirectCast(ld.TargetType, ReferencedVariableVariableTargetType)
                Dim v = DirectCast(Root.Variables.FindChild(rv.VariableRef), VariableSection)
                If v IsNot Nothing Then
                    results.AddRange(v.ResolveValueSources)
                End If
            Else
                results.Add(ld.TargetType)
            End If
        Next
        Return results
    End Function

    ''' <summary>
    ''' Follows primary targets only. A reference is replaced by the referenced variable's primary
    ''' target, again and again, until a non-reference type is reached and returned. A non-reference
    ''' argument is returned as is.
    ''' </summary>
    Public Function ResolveValueTarget(variableTargetType As VariableTargetType) As VariableTargetType

        If TypeOf variableTargetType Is ReferencedVariableVariableTargetType Then
            Dim rv = DirectCast(variableTargetType, ReferencedVariableVariableTargetType)
            Dim v = DirectCast(Root.Variables.FindChild(rv.VariableRef), VariableSection)
            Return ResolveValueTarget(v.PrimaryTarget.TargetType)
        Else
            Return variableTargetType
        End If

    End Function

    ''' <summary>
    ''' Works like ResolveValueSources, but over the primary target and the secondary targets
    ''' instead of the legacy datas. A referenced variable contributes its own ResolveValueTargets
    ''' result.
    ''' </summary>
    Public Function ResolveValueTargets() As IEnumerable(Of VariableTargetType)

        Dim results As New List(Of VariableTargetType)
        If TypeOf PrimaryTarget.TargetType Is ReferencedVariableVariableTargetType Then
            Dim rv = DirectCast(PrimaryTarget.TargetType, ReferencedVariableVariableTargetType)
            Dim v = DirectCast(Root.Variables.FindChild(rv.VariableRef), VariableSection)
            If v IsNot Nothing Then
                results.AddRange(v.ResolveValueTargets())
            End If
        Else
            results.Add(PrimaryTarget.TargetType)
        End If

        For Each st In SecondaryTargets
            ' Secondary targets with a ColumnRef are skipped entirely, so only secondaries without
            ' one add to the result.
            If String.IsNullOrEmpty(st.ColumnRef) Then
                If TypeOf st.TargetType Is ReferencedVariableVariableTargetType Then
                    Dim rv = DirectCast(st.TargetType, ReferencedVariableVariableTargetType)
                    Dim v = DirectCast(Root.Variables.FindChild(rv.VariableRef), VariableSection)
                    If v IsNot Nothing Then
                        results.AddRange(v.ResolveValueTargets)
                    End If
                Else
                    results.Add(st.TargetType)
                End If
            End If
        Next
        Return results
    End Function

    ''' <summary>
    ''' Unlike the other two resolvers, this one ignores the primary and secondary targets.
    ''' </summary>
    Public Function ResolveLegacyDatas() As IEnumerable(Of VariableTargetType)

        Dim results As New List(Of VariableTargetType)
        ' Like the other resolvers, an unknown referenced variable is skipped. A reference
        ' contributes only that variable's legacy data.
        For Each ld In LegacyDatas
            If TypeOf ld.TargetType Is ReferencedVariableVariableTargetType Then
                Dim rv = DirectCast(ld.TargetType, ReferencedVariableVariableTargetType)
                Dim v = DirectCast(Root.Variables.FindChild(rv.VariableRef), VariableSection)
                If v IsNot Nothing Then
                    results.AddRange(v.ResolveLegacyDatas())
                End If
            Else
                results.Add(ld.TargetType)
            End If
        Next
        Return results
    End Function

    ''' <summary>
    ''' Reads the fields directly, so it must run after all three target fields are set. It replaces
    ''' the list rather than changing the old one.
    ''' </summary>
    Private Sub ResolveAllTargets()
        Dim targets As New List(Of VariableTarget)
        targets.Add(PrimaryTarget)
        targets.AddRange(_secondaryTargets)
        targets.AddRange(_legacyDatas)
        _allTargets = targets
    End Sub

    ''' <summary>
    ''' Walks each mode's classification tree depth first and returns every classification that
    ''' lists this variable among its variables, in the order first reached.
    ''' </summary>
    Public Function ResolveUsedInClassifications() As IEnumerable(Of ClassificationSectionBase)
        Dim result As New List(Of ClassificationSectionBase)
        Dim resolveClassificationsAction As Action(Of ClassificationSectionBase)
        resolveClassificationsAction =
            Sub(classification As ClassificationSectionBase)
                For Each cv In classification.Variables
                    ' The Contains check keeps a classification from being added twice when
                    ' several of its variables reference this Id.
                    If cv.VariableRef = [Id] AndAlso Not result.Contains(classification) Then
                        result.Add(classification)
                    End If
                Next
                ' Every child is cast to ClassificationSectionBase, so the tree below a
                ' classification must hold only classifications.
                For Each cl In classification.Children
                    resolveClassificationsAction(DirectCast(cl, ClassificationSectionBase))
                Next
            End Sub
        For Each m In Root.Modes.Children
            Dim mode = DirectCast(m, ModeSection)
            For Each cs In mode.Classifications.Children
                Dim classificationSection = DirectCast(cs, ClassificationSectionBase)
                resolveClassificationsAction(classificationSection)
            Next
        Next
        Return result
    End Function

#End Region

#Region " CREATE "

    Protected Overrides Function CreateElement() As XElement

        ' The template holds every container that the property setters and CreateChildren rely on:
        ' a Text variable type, empty default value and validation lists, and a custom-property
        ' primary target. The Id attribute starts as a placeholder.
        Dim var = <var:VariableDefinition Id="TempId">
                      <var:VariableType>
                          <var:Text/>
                      </var:VariableType>
                      <var:DefaultValue/>
                      <var:Validation/>
                      <var:PrimaryTarget>
                          <var:CustomProperty/>
                      </var:PrimaryTarget>
                  </var:VariableDefinition>
        Return var
    End Function

#End Region

#Region " OVERRIDES "

    Public Overrides Function ToString() As String
        Return $"Variable {[Name]}"
    End Function

    Public Overrides Sub CreateChildren()

        ' Missing containers are created before the typed values are parsed, because the
        ' VariableType and DefaultValueType setters look the containers up and write into them.
        Dim varType = Me.Element.<var:VariableType>.FirstOrDefault
        If varType Is Nothing Then
            Me.Element.AddFirst(<var:VariableType/>)
        End If

        ' An absent or empty VariableType falls back to a text type through the property setter,
        ' which also writes that type's XML. Otherwise the first child element is parsed straight
        ' into the field, and the XML is not rewritten.
        If varType Is Nothing OrElse varType.Elements.Count = 0 Then ' When VariableType is added using the user interface, and removed, it has no Child Elements.

            VariableType = New TextVariableType(Me)
        Else
            _variableType = VariableType.Parse(varType.Elements.First, Me)
        End If

        Dim defaultValueContainer = Me.Element.<var:DefaultValue>.FirstOrDefault
        If defaultValueContainer Is Nothing Then
            ' The new DefaultValue container is placed directly after VariableType. The default
            ' value is parsed after the variable type because DefaultValueType.Parse takes
            ' _variableType.
            Me.Element.<var:VariableType>.First.AddAfterSelf(<var:DefaultValue/>)
        End If

        If defaultValueContainer Is Nothing OrElse defaultValueContainer.Elements.Count = 0 Then ' When DefaultValueType  is added using the user interface, and removed, it has no Child Elements.
            DefaultValueType = New NoneDefaultValue(Me)
        Else
            _defaultValueType = DefaultValueType.Parse(defaultValueContainer.Elements.First, _variableType, Me)
        End If

        Dim validationList = New List(Of VariableValidationType)
        Dim validationContainer = Me.Element.<var:Validation>.FirstOrDefault

        ' No container is created for validations, so this loop needs a Validation element to be
        ' present. Each child element becomes one parsed validation.
        For Each v In validationContainer.Elements
            validationList.Add(VariableValidationType.Parse(v, Me))
        Next
        _validations = validationList

        ' A PrimaryTarget element is likewise required, since First throws when it is absent.
        Dim primaryTargetContainer = Me.Element.<var:PrimaryTarget>.First
        _primaryTarget = New PrimaryTarget(primaryTargetContainer)


        Dim secondaryTargetList As New List(Of SecondaryTarget)
        For Each se In Me.Element.<var:SecondaryTarget>
            secondaryTargetList.Add(New SecondaryTarget(se))
        Next
        _secondaryTargets = secondaryTargetList

        Dim legacyDataList As New List(Of LegacyData)
        For Each sl In Me.Element.<var:LegacyData>
            legacyDataList.Add(New LegacyData(sl))
        Next
        _legacyDatas = legacyDataList

        ' AllTargets is built only once the primary, secondary and legacy fields are all filled.
        Me.ResolveAllTargets()

        ' The base CreateChildren runs last, after every typed field of this section is ready.
        MyBase.CreateChildren()
    End Sub

    Public Overrides ReadOnly Property DragDropBehavior As DragDropBehavior
        Get
            ' Variables can be copied by drag and drop.
            Return DragDropBehavior.CanBeCopied
        End Get
    End Property

#End Region

End Class

End Namespace
