' Turns parameter link items into joined parameter values. When a target selection is set, it also
' writes each selection item's result into that target, under the parameter path its definition
' names. GetValue1 walks a link type's items in order and joins what GetValue returns for each.
' GetValue copies text items straight through, and for selection items it asks a resolver chosen
' by selection type for each child's value. Selection must be set before evaluation, because the
' resolvers and the write-back both read the same target field.
Imports SolbeLia.Interfaces
Imports SolbeLia.Library.Xml
Imports System.IO
Imports System.Text
Imports System.Xml.Linq
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

Namespace Online
    Public Class ParameterLinkAdapter
        Implements IParameterLinkAdapter

#Region "Fields"

        Dim _documentAdapter As DocumentDataAdapter
        Dim _targetSelection As ISelection
        Dim _schemaSource As ISchemaSource
        ''' <summary>
        ''' Created empty with the adapter and returned by reference from ParameterLinks, so callers
        ''' fill and edit this same list.
        ''' </summary>
        Dim _parameterLinks As New List(Of ParameterLink)

#End Region

#Region "Constructor"

        Public Sub New(ByVal documentAdapter As DocumentDataAdapter)
            _documentAdapter = documentAdapter
            ' The schema source must be provided
            Dim schemaPath As String = System.IO.Path.GetDirectoryName(Me.GetType().Assembly.Location) + "\Schemas"
            _schemaSource = New SchemaSource(schemaPath)
        End Sub

#End Region

#Region "IParameterSource.Methods"

        Public Function GetParameters(ByVal selection As ISelectionInfo) As ParameterInfoCollection Implements IParameterLinkAdapter.GetParameters

            ' No parameters are offered for any selection; the result is always a new, empty
            ' collection.
            Return New ParameterInfoCollection
        End Function

        Public Function GetValue(ByVal item As ParameterLinkItem) As ParameterValue Implements IParameterLinkAdapter.GetValue
            Dim value As ParameterValue = ParameterValue.Empty
            Dim expression As New StringBuilder
            Dim evaluatedValue As New StringBuilder

            ' The type test is an exact match, so an item whose runtime type is a subclass of
            ' ParameterLinkText or ParameterLinkSelection takes neither branch and yields empty
            ' strings.
            If item.GetType.Equals(GetType(ParameterLinkText)) Then
                Dim text As ParameterLinkText = CType(item, ParameterLinkText)
                evaluatedValue.Append(text.Value)
                expression.Append(text.Value)
            End If

            If item.GetType.Equals(GetType(ParameterLinkSelection)) Then
                Dim selectionItem As ParameterLinkSelection = CType(item, ParameterLinkSelection)
                Dim selectionValue As ParameterValue = ParameterValue.Empty

                ' Get values for all children selection items
                For Each selectionChild As ISelectionInfo In selectionItem.Selections
                    selectionValue = GetSelectionValue(selectionChild)
                    ' A child whose resolver gives no evaluated value adds nothing to the
                    ' evaluated text but still adds its expression, so the two joined strings can
                    ' differ.
                    If Not selectionValue.EvaluatedValue Is Nothing Then
                        evaluatedValue.Append(selectionValue.EvaluatedValue.ToString)
                    End If
                    expression.Append(selectionValue.Expression)
                Next

                ' The parameter path exists on the target selection
                ' Recursively get values for children parameter link item (selection or text)
                ' Concatenate results into a single value
                If Not _targetSelection Is Nothing Then
                    ' Definitions are looked up two levels above the selection item, and the one
                    ' whose Id attribute equals ParameterRef is used; if several match, only the
                    ' first counts.
                    Dim definitionFolder As XElement = selectionItem.Parent.Parent.ParameterDefinitions
                    If Not definitionFolder Is Nothing Then
                        Dim matchedFolders = From folder In definitionFolder...<pd:ParameterDefinition> _
                             Where folder.@Id = selectionItem.ParameterRef Select folder

                        If matchedFolders.Count > 0 Then
                            Dim parameterFolder As XElement = matchedFolders.First
                            If Not String.IsNullOrEmpty(parameterFolder.@ParameterPath) Then
                                ' This writes the concatenated values of all children.
                                value.EvaluatedValue = evaluatedValue.ToString
                                value.Expression = expression.ToString
                                ' Assigning through the ParameterValue indexer pushes the joined
                                ' value into the target selection; with an empty ParameterPath
                                ' nothing is written, but the value is still returned below.
                                _targetSelection.ParameterValue(parameterFolder.@ParameterPath) = value
                            End If
                        End If
                    End If
                End If
            End If

            value.EvaluatedValue = evaluatedValue.ToString
            value.Expression = expression.ToString
            Return value


        End Function

        ''' <summary>
        ''' Evaluates a whole link type in item order with no separator. For items [selection
        ''' resolving to 25, text " mm"] the evaluated text is "25 mm". A Nothing type gives empty
        ''' strings.
        ''' </summary>
        Function GetValue1(ByVal type As ParameterLinkType) As ParameterValue Implements IParameterLinkAdapter.GetValue
            Dim value As ParameterValue = ParameterValue.Empty
            Dim expressions As New StringBuilder
            Dim evaluatedValues As New StringBuilder

            If Not type Is Nothing Then
                For Each item As ParameterLinkItem In type.Items
                    Dim itemValue As ParameterValue = GetValue(item)
                    ' GetValue always sets EvaluatedValue to a string, so ToString here does not
                    ' meet Nothing.
                    evaluatedValues.Append(itemValue.EvaluatedValue.ToString)
                    expressions.Append(itemValue.Expression)
                Next
            End If

            value.EvaluatedValue = evaluatedValues.ToString
            value.Expression = expressions.ToString
            Return value

        End Function

        Private Function GetSelectionValue(ByVal selection As ISelectionInfo) As ParameterValue
            Dim returnValue As ParameterValue = ParameterValue.Empty
            Dim resolver As SelectionValueResolver = CreateResolver(selection)
            If Not resolver Is Nothing Then
                returnValue = resolver.Value
            End If

            Return returnValue
        End Function

        Private Function CreateResolver(ByVal selection As ISelectionInfo) As SelectionValueResolver
            Dim resolver As SelectionValueResolver = Nothing
            ' Every child selection gets a resolver built with the current target selection and
            ' document adapter. Parameter and geometric entity selections get their own resolver
            ' classes, and all other types get the base resolver.
            Select Case selection.Type
                Case SelectionType.Parameter
                    Return New ParameterSelectionValueResolver(selection, _targetSelection, _documentAdapter)
                Case SelectionType.GeometricEntity
                    Return New GeometricEntityValueResolver(selection, _targetSelection, _documentAdapter)
                Case Else
                    Return New SelectionValueResolver(selection, _targetSelection, _documentAdapter)
            End Select
        End Function


        Public Property Selection() As ISelection Implements IParameterLinkAdapter.Selection
            Get
                Return Me._targetSelection
            End Get
            Set(ByVal value As ISelection)
                ' Replacing the target changes where later GetValue calls write and what new
                ' resolvers see; setting Nothing turns write-back off.
                Me._targetSelection = value
            End Set
        End Property


        Public Function GetSchemaSource() As ISchemaSource Implements IParameterLinkSource.GetSchemaSource
            Return Me._schemaSource
        End Function

        Public ReadOnly Property ParameterLinks() As System.Collections.Generic.List(Of ParameterLink) Implements IParameterLinkSource.ParameterLinks
            Get
                Return Me._parameterLinks
            End Get
        End Property


#End Region


    End Class

End Namespace
