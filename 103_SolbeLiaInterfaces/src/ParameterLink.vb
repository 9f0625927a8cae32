Imports System.Windows
Imports System.Windows.Markup
Imports System.Diagnostics
Imports System.Xml.Linq
Imports System.IO
Imports System.Xml
Imports System.Collections.ObjectModel
Imports System.Collections.Generic
Imports <xmlns:pl="http://www.solbelia.com/Schemas/Cad/ParameterLink.1.1.0.xsd">
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

''' <summary>
''' Bindable link between a target parameter and a selectable link type. It keeps the LinkData XML,
''' Value, Expression and LinkTypeName in step with SelectedType.
''' </summary>
Public Class ParameterLink
    Inherits FrameworkElement

    Public Shared ReadOnly LinkDefinitionRefProperty As DependencyProperty = DependencyProperty.Register("LinkDefinitionRef", GetType(String), GetType(ParameterLink), New FrameworkPropertyMetadata(String.Empty))
    Public Shared ReadOnly ParameterDefinitionsProperty As DependencyProperty = DependencyProperty.Register("ParameterDefinitions", GetType(XElement), GetType(ParameterLink), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly LinkDefinitionsProperty As DependencyProperty = DependencyProperty.Register("LinkDefinitions", GetType(XElement), GetType(ParameterLink), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly AdapterProperty As DependencyProperty = DependencyProperty.Register("Adapter", GetType(IParameterLinkAdapter), GetType(ParameterLink), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly TargetParameterRefProperty As DependencyProperty = DependencyProperty.Register("TargetParameterRef", GetType(String), GetType(ParameterLink), New FrameworkPropertyMetadata(String.Empty))
    Public Shared ReadOnly EnableManualEditProperty As DependencyProperty = DependencyProperty.Register("EnableManualEdit", GetType(Boolean), GetType(ParameterLink), New FrameworkPropertyMetadata(True))
    Public Shared ReadOnly LinkDataProperty As DependencyProperty = DependencyProperty.Register("LinkData", GetType(String), GetType(ParameterLink), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly SelectedTypeProperty As DependencyProperty = DependencyProperty.Register("SelectedType", GetType(ParameterLinkType), GetType(ParameterLink), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly ExpressionProperty As DependencyProperty = DependencyProperty.Register("Expression", GetType(String), GetType(ParameterLink), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly LinkTypeNameProperty As DependencyProperty = DependencyProperty.Register("LinkTypeName", GetType(String), GetType(ParameterLink), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Object), GetType(ParameterLink), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly IsContradictoryProperty As DependencyProperty = DependencyProperty.Register("IsContradictory", GetType(Boolean), GetType(ParameterLink), New FrameworkPropertyMetadata(Nothing))

    ''' <summary>
    ''' True while LinkData is being read into SelectedType. The selection changes this causes must
    ''' then keep the parsed selections and must not write LinkData back.
    ''' </summary>
    Private _parsingLinkData As Boolean = False
    ''' <summary>
    ''' True while this element writes LinkData itself, so that write does not trigger a re-parse of
    ''' its own output.
    ''' </summary>
    Private _updatingLinkData As Boolean = False

#Region "Framework element properties"

    Public Property LinkDefinitionRef() As String
        Get
            Return CType(GetValue(LinkDefinitionRefProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(LinkDefinitionRefProperty, value)
        End Set
    End Property

    Public Property ParameterDefinitions() As XElement
        Get
            Return DirectCast(GetValue(ParameterDefinitionsProperty), XElement)
        End Get
        Set(ByVal value As XElement)
            SetValue(ParameterDefinitionsProperty, value)
        End Set
    End Property

    Public Property LinkDefinitions() As XElement
        Get
            Return DirectCast(GetValue(LinkDefinitionsProperty), XElement)
        End Get
        Set(ByVal value As XElement)
            SetValue(LinkDefinitionsProperty, value)
        End Set
    End Property

    Public Property Adapter() As IParameterLinkAdapter
        Get
            Return DirectCast(GetValue(AdapterProperty), IParameterLinkAdapter)
        End Get
        Set(ByVal value As IParameterLinkAdapter)
            SetValue(AdapterProperty, value)
        End Set
    End Property

    Public Property TargetParameterRef() As String
        Get
            Return CType(GetValue(TargetParameterRefProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(TargetParameterRefProperty, value)
        End Set
    End Property

    Public Property EnableManualEdit() As Boolean
        Get
            Return CType(GetValue(EnableManualEditProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(EnableManualEditProperty, value)
        End Set
    End Property

    Public Property LinkData() As String
        Get
            Return CType(GetValue(LinkDataProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(LinkDataProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnPropertyChanged(ByVal e As System.Windows.DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If e.Property Is ValueProperty Then
            Trace.WriteLine("Value changed")
        End If

        If e.Property Is ExpressionProperty Then
            Trace.WriteLine("Expression changed")
        End If

        If e.Property Is EnableManualEditProperty Then
            Trace.WriteLine("EnableManualEdit changed")
        End If

        If e.Property Is LinkDataProperty Then
            ' Skipped during UpdateLinkData, otherwise every write would be parsed straight back
            ' into SelectedType.
            If Not _updatingLinkData Then ParseLinkData()
        End If

        If e.Property Is LinkDefinitionsProperty Then
            ' Runs only when the LinkDefinitions element itself is replaced. Edits inside the same
            ' XElement do not reach this.
            UpdateLinkTypes()
        End If

        If e.Property Is AdapterProperty Then
            If e.OldValue IsNot Nothing AndAlso e.OldValue IsNot e.NewValue Then
                DirectCast(e.OldValue, IParameterLinkAdapter).ParameterLinks.Remove(Me)
            End If
            ' The Contains check prevents a second registration when the same adapter is assigned
            ' again.
            If Me.Adapter IsNot Nothing AndAlso Not Me.Adapter.ParameterLinks.Contains(Me) Then
                Me.Adapter.ParameterLinks.Add(Me)
            End If
        End If

        ' Repond to changes in the selected type.
        If e.Property Is SelectedTypeProperty Then
            ' Disconnect from old type.
            If e.OldValue IsNot Nothing Then
                ' Only the selected type stays wired. Otherwise an unselected type's content
                ' changes would still overwrite Value and LinkData.
                RemoveHandler DirectCast(e.OldValue, ParameterLinkType).ContentChanged, AddressOf LinkTypeContentChangedHandler
                RemoveHandler DirectCast(e.OldValue, ParameterLinkType).RequestChangeFocus, AddressOf RequestChangeFocusHandler
            End If

            ' Connect to new type.
            If e.NewValue IsNot Nothing Then
                AddHandler DirectCast(e.NewValue, ParameterLinkType).ContentChanged, AddressOf LinkTypeContentChangedHandler
                AddHandler DirectCast(e.NewValue, ParameterLinkType).RequestChangeFocus, AddressOf RequestChangeFocusHandler
            End If

            ' Update link value, link expression, reset link data, etc.
            Dim oldValue = DirectCast(e.OldValue, ParameterLinkType)
            Dim newValue = DirectCast(e.NewValue, ParameterLinkType)

            ' An empty Id marks the placeholder "no link" type. Manual editing is allowed only for
            ' that type or for no type.
            If newValue Is Nothing OrElse String.IsNullOrEmpty(newValue.Id) Then
                Me.EnableManualEdit = True
            Else
                Me.EnableManualEdit = False
            End If

            ' No action is taken if we have a contradiction, user will have to resolve.
            If Not Me.IsContradictory Then
                ' Reset the old type.
                If oldValue IsNot Nothing AndAlso Not String.IsNullOrEmpty(oldValue.Id) Then
                    ' Selections are cleared before UpdateValue, so the value computed for the old
                    ' type reflects its cleared state.
                    oldValue.ClearSelections()

                    ' Update value.
                    Me.UpdateValue(oldValue)
                End If

                ' Update the new type.
                If newValue Is Nothing OrElse String.IsNullOrEmpty(newValue.Id) Then
                    ' Update value.
                    Me.UpdateValue(newValue)

                    ' Update link data if not empty link type.
                    Me.UpdateLinkData()
                Else
                    ' During parsing the new type comes from stored data, and its selections must
                    ' survive. Outside parsing, the type starts fresh with only its first
                    ' selection active.
                    If Not _parsingLinkData Then
                        ' Reset the type.
                        newValue.ClearSelections()

                        ' Activate the first selection by default.
                        newValue.ActivateFirstSelection()
                    End If
                End If

            End If
        End If

    End Sub

#End Region

    Private Sub RequestChangeFocusHandler(ByVal sender As Object, ByVal e As RequestChangeFocusEventArgs)
        Me.OnRequestChangeFocus(e)
    End Sub

    Private Sub LinkTypeContentChangedHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Ignored while parsing, so loading stored data neither recomputes the value nor writes
        ' LinkData back.
        If Not _parsingLinkData Then
            ' Update value.
            UpdateValue(Me.SelectedType)

            ' Update link data.
            UpdateLinkData()
        End If
    End Sub

#Region "Link data parsing and updating"

    ''' <summary>
    ''' Reads LinkData into SelectedType. Null or empty data clears the selection. Only the first
    ''' matching ParameterLink and its first ParameterLinkType are used. Malformed XML is traced and
    ''' leaves the current selection as it was.
    ''' </summary>
    Private Sub ParseLinkData()
        Trace.WriteLine("Parsing parameter link data...")
        ' Set before the Try so the Finally clears it on every path, including the early return
        ' for empty data.
        _parsingLinkData = True

        Try
            Dim data = Me.LinkData
            If String.IsNullOrEmpty(data) Then
                Me.SelectedType = Nothing
                Return
            End If

            ' Load link data text. Note that we use an XmlTextReader, which doesn't go beyond 
            ' umlauts, unlike the default XmlReader (.Create), which does, and seems to be the 
            ' issue with LoadXml and Parse above. See 
            ' http://social.msdn.microsoft.com/forums/en-us/winforms/thread/6c98412f-352b-4dc7-87aa-bd9428c8859c/.
            Dim linkReader As New XmlTextReader(New StringReader(data))
            ' Stops the reader from resolving external DTDs or entities referenced in the link
            ' data.
            linkReader.XmlResolver = Nothing
            ' Needs Adapter whenever LinkData is non-empty. Without one this throws, and the error
            ' is not caught by the XmlException handler.
            Dim doc As New ParameterLinkDocument(Me.Adapter.GetSchemaSource)
            doc.Load(linkReader)

            Dim root = doc.Document.Root

            ' Get and parse the link data.
            Dim targetPLs = From element In root.<pl:ParameterLink>
                            Where element.@TargetParameterRef = Me.TargetParameterRef
                            Select element

            ' When reusing parameters, its gets trickier. If this parameter is a reused one,
            ' find the first parameter link that is based on the declaring parameter.
            If targetPLs.Count = 0 AndAlso Me.ParameterDefinitions IsNot Nothing Then
                ' For a reused parameter, the ParameterPath of its definition is looked up as a
                ' TargetParameterRef instead. This finds the link stored for the declaring
                ' parameter. Only the first matching definition counts.
                Dim targetParamIds = From element In Me.ParameterDefinitions...<pd:ParameterDefinition>
                                     Where element.@Id = Me.TargetParameterRef
                                     Select element.@ParameterPath

                If targetParamIds.Count > 0 Then
                    Dim targetId = targetParamIds.First()
                    targetPLs = From element In root.<pl:ParameterLink>
                                Where element.@TargetParameterRef = targetId
                                Select element
                End If
            End If

            ' The selection is rebuilt only when the stored type differs in XML from the current
            ' selection's Source. Re-parsing identical data leaves SelectedType and its handlers
            ' untouched.
            If targetPLs.Count > 0 Then
                ' Get the link type data. Currently we're only using one type.
                If targetPLs.First().<pl:ParameterLinkType>.Count > 0 Then
                    ' Check if we already have an identical link type.
                    If Me.SelectedType Is Nothing OrElse _
                        Not XNode.DeepEquals(Me.SelectedType.Source, targetPLs.First().Elements().First()) Then

                        ' Create dummy PLD element that we convert to ParameterLinkDefinition.
                        Dim plt As New ParameterLinkType(Me, targetPLs.First().<pl:ParameterLinkType>.First())

                        ' Check if this type already exists in the pld collection.
                        Dim existingPLTs = From pld As ParameterLinkType _
                                            In Me.LinkTypes _
                                            Where pld IsNot Nothing AndAlso pld.ToString().Equals(plt.ToString())
                                            Select pld

                        ' A type with the same ToString text is replaced in place. This keeps its
                        ' position and avoids two equivalent entries, and the parsed instance
                        ' becomes the one selected.
                        If existingPLTs.Count > 0 Then
                            Dim index = Me.LinkTypes.IndexOf(existingPLTs(0))

                            ' Replace the existing type with the new one.
                            Me.LinkTypes(index) = plt
                        Else
                            ' Add the type to the collection.
                            Me.LinkTypes.Add(plt)
                        End If

                        ' Set while _parsingLinkData is True, so the change handler keeps the
                        ' parsed selections and does not write LinkData.
                        Me.SelectedType = plt
                    End If

                End If
            End If

        Catch ex As XmlException
            Trace.WriteLine(String.Format("Failed to parse link data: {0}", ex.Message))
        Catch ex As Exception
            Throw
        Finally
            _parsingLinkData = False
        End Try
    End Sub

    ''' <summary>
    ''' Writes this link's ParameterLink element into LinkData. Existing data is parsed, and only
    ''' the entry for this TargetParameterRef is replaced or appended, so entries for other targets
    ''' in the same string are kept. With no prior data, the result is a ParameterLinks root holding
    ''' only this link.
    ''' </summary>
    Private Sub UpdateLinkData()
        Trace.WriteLine("Updating parameter link data...")
        ' Covers the LinkData assignment at the end, which would otherwise trigger ParseLinkData.
        _updatingLinkData = True

        Try
            ' Store link data before modifications.
            Dim originalData = Me.LinkData

            ' Create link type input.
            Dim plXml = Me.ToXml()

            ' Create the root node for each parameter link DFF.
            Dim plsXml As XElement = <pl:ParameterLinks/>
            ' This root is stored only when LinkData was empty. Otherwise the parsed root replaces
            ' it below.
            plsXml.Add(plXml)

            ' Parse the original document and update the link specific to this DFF. It may already have been modified by other DFF's 
            ' and we have to take the latest modifications into account. If the link doesn't exist, we add it.
            If Not String.IsNullOrEmpty(originalData) Then
                ' Load link data text. Note that we use an XmlTextReader, which doesn't go beyond 
                ' umlauts, unlike the default XmlReader (.Create), which does, and seems to be the 
                ' issue with LoadXml and Parse above. See 
                ' http://social.msdn.microsoft.com/forums/en-us/winforms/thread/6c98412f-352b-4dc7-87aa-bd9428c8859c/.
                Dim linkReader As New XmlTextReader(New StringReader(originalData))
                linkReader.XmlResolver = Nothing
                ' Like ParseLinkData, this needs Adapter once LinkData holds text.
                Dim doc As New ParameterLinkDocument(Me.Adapter.GetSchemaSource)
                doc.Load(linkReader)

                Dim root = doc.Document.Root

                ' Check if the link node already exists.
                Dim targetPLs = From element In root.<pl:ParameterLink>
                                Where element.@TargetParameterRef = Me.TargetParameterRef
                                Select element

                ' Note: I did consider deleting any PL and recreate, which would keep them ordered, but this implementation turned out to be quite
                '       tricky due to all the namespaces messing with the XNames, so I simply retained what I consider an easier and less fragile implementation.

                If targetPLs.Count = 0 Then
                    ' We need to insert the link node.
                    root.Add(plXml)
                Else
                    ' Update link.
                    targetPLs(0).ReplaceWith(plXml)
                End If

                ' Replace original PLs node with new one.
                plsXml = root
            End If

            ' Store the link data.
            Me.LinkData = plsXml.ToString
        Catch ex As Exception
            Throw
        Finally
            _updatingLinkData = False
        End Try
    End Sub

    ''' <summary>
    ''' Builds the ParameterLink element for this target. With no selected type the element is
    ''' empty.
    ''' </summary>
    Friend Function ToXml() As XElement
        ' Create link type input.
        ' E.g. <pl:ParameterLink TargetParameterRef="..."><pl:ParameterLinkType>...</pl:ParameterLinkType></pl:ParameterLink>
        Dim plNode = <pl:ParameterLink TargetParameterRef=<%= Me.TargetParameterRef %>></pl:ParameterLink>

        With plNode
            If Me.SelectedType IsNot Nothing Then .Add(Me.SelectedType.Source)
        End With

        Return plNode
    End Function

#End Region

    ''' <summary>
    ''' For a real type, LinkTypeName, Value and Expression are refreshed. Without an adapter, Value
    ''' and Expression come from ParameterValue.Empty. For no type or the empty-Id placeholder, only
    ''' LinkTypeName is cleared, and Value and Expression keep their current contents.
    ''' </summary>
    Private Sub UpdateValue(ByVal linkType As ParameterLinkType)
        ' Compute expression and value, unless empty link type.
        Dim paramValue = ParameterValue.Empty

        If linkType IsNot Nothing AndAlso Not String.IsNullOrEmpty(linkType.Id) Then
            ' Set link type name.
            Me.LinkTypeName = linkType.Name

            ' Update link value.
            Dim linkAdapter = Me.Adapter

            If linkAdapter IsNot Nothing Then
                paramValue = linkAdapter.GetValue(linkType)
            End If

            Me.Value = paramValue.EvaluatedValue

            ' Update link expression.
            Me.Expression = paramValue.Expression
        Else
            ' Set link type name.
            Me.LinkTypeName = String.Empty
        End If
    End Sub

#Region "Link types"

    ''' <summary>
    ''' Rebuilds LinkTypes from the ParameterLinkDefinition whose Id equals LinkDefinitionRef. Index
    ''' 0 always holds an empty-Id placeholder, followed by that definition's types in document
    ''' order. With no definitions or no matching Id, only the placeholder remains.
    ''' </summary>
    Private Sub UpdateLinkTypes()
        ' Keep a copy of the old types.
        Dim oldTypes = _linkTypes.ToArray()

        ' Suck out the PLs that apply to this link.
        Dim pls As IEnumerable(Of ParameterLinkType) = New ParameterLinkTypeCollection

        ' Parse available types. Note that while we use the 'plt' syntax in declaring it, 
        ' the PLD will load this into a more appropriate schema/document.
        If Me.LinkDefinitions IsNot Nothing Then
            Dim definitions = From element In Me.LinkDefinitions.<pl:ParameterLinkDefinition>
                              Where Me.LinkDefinitionRef.Equals(element.@Id)
                              Select element

            If definitions.Count > 0 Then
                ' The query is lazy. Its ParameterLinkType instances are created by the loop
                ' below, after the old types have been removed.
                pls = From element In definitions(0).<pl:ParameterLinkType>
                      Select New ParameterLinkType(Me, element)
            End If
        End If

        ' Remove the unused old PLDs from the collection.
        For Each plt As ParameterLinkType In oldTypes
            _linkTypes.Remove(plt)
        Next

        ' Add an empty PLD to the collection.
        Dim plt0 As XElement = <pl:ParameterLinkType Id=""/>
        ' The empty Id makes this the "no link" choice, which enables manual editing and skips
        ' value computation.
        Dim l0 = New ParameterLinkType(Me, plt0)
        _linkTypes.Add(l0)

        For Each plt As ParameterLinkType In pls
            _linkTypes.Add(plt)
        Next

    End Sub

    Public ReadOnly Property LinkTypes() As ParameterLinkTypeCollection
        Get
            Return Me._linkTypes
        End Get
    End Property
    Private _linkTypes As New ParameterLinkTypeCollection

    Public Property SelectedType() As ParameterLinkType
        Get
            Return DirectCast(GetValue(SelectedTypeProperty), ParameterLinkType)
        End Get
        Set(ByVal value As ParameterLinkType)
            SetValue(SelectedTypeProperty, value)
        End Set
    End Property

    Public Property Expression() As String
        Get
            Return CType(GetValue(ExpressionProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(ExpressionProperty, value)
        End Set
    End Property

    Public Property LinkTypeName() As String
        Get
            Return CType(GetValue(LinkTypeNameProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(LinkTypeNameProperty, value)
        End Set
    End Property

    Public Property Value() As Object
        Get
            Return GetValue(ValueProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(ValueProperty, value)
        End Set
    End Property

    Public Property IsContradictory() As Boolean
        Get
            Return CType(GetValue(IsContradictoryProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsContradictoryProperty, value)
        End Set
    End Property

#End Region

    Public Event RequestChangeFocus As RequestChangeFocusEventHandler

    Protected Overridable Sub OnRequestChangeFocus(ByVal e As RequestChangeFocusEventArgs)
        RaiseEvent RequestChangeFocus(Me, e)
    End Sub

End Class
