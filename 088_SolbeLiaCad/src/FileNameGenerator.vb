Imports System.Xml.Linq
Imports System.Text
Imports SolbeLia.Interfaces
Imports <xmlns:fn="http://www.solbelia.com/Schemas/Cad/FileNames.1.2.0.xsd">
Imports <xmlns:pd="http://www.solbelia.com/Schemas/Cad/ParameterDefinition.1.1.0.xsd">

''' <summary>
''' Builds names by walking the child elements of one definition in order. Each element gives a
''' text part through GetValue, and each proposal method has its own rule for when separators
''' are kept.
''' </summary>
Public Class FileNameGenerator

    Private _fileNameSource As XElement
    Private _directoryNameSource As XElement

    Public Sub New(ByVal fileNameSource As XElement, ByVal directoryNameSource As XElement)

        If fileNameSource Is Nothing Then Throw New ArgumentNullException("fileNameSource")
        If directoryNameSource Is Nothing Then Throw New ArgumentNullException("directoryNameSource")

        Me._fileNameSource = fileNameSource
        Me._directoryNameSource = directoryNameSource

    End Sub

    Public ReadOnly Property FileNameSource() As XElement
        Get
            Return Me._fileNameSource
        End Get
    End Property

    Public ReadOnly Property DirectoryNameSource() As XElement
        Get
            Return Me._directoryNameSource
        End Get
    End Property

    ''' <summary>
    ''' Returns String.Empty when no definition matches, while GetProposedFileNameFor returns
    ''' Nothing. Only the first DirectoryNameDefinition with the given Id is used.
    ''' </summary>
    Public Function GetProposedDirectoryNameFor(ByVal component As Component, ByVal definitionId As String) As String
        If Me._directoryNameSource Is Nothing Then
            Return String.Empty
        End If

        Dim sb As New StringBuilder
        Dim directoryNameDefinitionNodes = From e In Me._directoryNameSource.<fn:DirectoryNameDefinition> _
            Where e.@Id = definitionId _
            Select e

        If directoryNameDefinitionNodes.Count > 0 Then
            Dim directoryNameDefinitionNode As XElement = directoryNameDefinitionNodes.First
            Dim directoryNameComponentList As New List(Of String)
            ' A separator, or a part with an empty value, is appended only after something has
            ' been collected and when the last entry is not already a separator. So a leading
            ' separator is dropped and two separator elements in a row give one, but a
            ' trailing separator is kept.
            For Each element In directoryNameDefinitionNode.Elements
                Dim value As String = GetValue(component, element)
                If element.Name.LocalName <> "DirectorySeparator" AndAlso Not String.IsNullOrEmpty(value) Then
                    directoryNameComponentList.Add(value)
                Else
                    If directoryNameComponentList.Count > 0 Then
                        If directoryNameComponentList(directoryNameComponentList.Count - 1) = System.IO.Path.DirectorySeparatorChar Then
                            'do nothing because we already have a dir separator, and need no more
                        Else
                            directoryNameComponentList.Add(value)
                        End If
                    End If
                End If
            Next

            For Each s In directoryNameComponentList
                sb.Append(s)
            Next

        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Reads the component's own referenced document, not its parent's, and returns its file
    ''' name without extension, e.g. "C:\parts\bolt.asm" gives "bolt".
    ''' </summary>
    Private Function GetProposedParentComponentName(ByVal component As Component) As String
        Dim parentComponentName As String = IO.Path.GetFileNameWithoutExtension(component.ReferencedDocument.FileName)
        Return parentComponentName
    End Function

    ''' <summary>
    ''' Returns Nothing when no definition matches or every part comes out empty. Only the first
    ''' FileNameDefinition with the given Id is used.
    ''' </summary>
    Public Function GetProposedFileNameFor(ByVal component As Component, ByVal definitionId As String) As String

        If Me._fileNameSource Is Nothing Then
            Return Nothing
        End If

        Dim sb As New StringBuilder
        Dim fileNameDefinitionNodes = From e In Me._fileNameSource.<fn:FileNameDefinition> _
            Where e.@Id = definitionId _
            Select e

        If fileNameDefinitionNodes.Count > 0 Then
            Dim fileNameDefinitionNode As XElement = fileNameDefinitionNodes.First
            Dim fileNameComponentList As New List(Of String)
            ' A separator, or a part with an empty value, is kept only after something has
            ' been collected and when the element right after it gives a non-empty value. Only
            ' that one next element is checked. Example: Parameter "P1", Separator "-", empty
            ' Parameter, Separator "-", String "X" gives "P1-X".
            For Each element In fileNameDefinitionNode.Elements
                Dim value As String = GetValue(component, element)
                If element.Name.LocalName <> "Separator" AndAlso Not String.IsNullOrEmpty(value) Then
                    fileNameComponentList.Add(value)
                Else
                    If fileNameComponentList.Count > 0 AndAlso element.ElementsAfterSelf.Count > 0 Then
                        Dim nextElement As XElement = element.ElementsAfterSelf.First
                        If nextElement IsNot Nothing AndAlso Not String.IsNullOrEmpty(Me.GetValue(component, nextElement)) Then
                            fileNameComponentList.Add(value)
                        End If
                    End If
                End If
            Next

            For Each s In fileNameComponentList
                sb.Append(s)
            Next

        End If

        ' The extension is taken from the referenced document, so the proposed name keeps the
        ' current file type. It is added only when some part was produced.
        If sb.Length > 0 Then

            sb.Append(IO.Path.GetExtension(component.ReferencedDocument.FileName))
            Return sb.ToString

        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Maps one definition element to text by its local name. Unknown names and missing values
    ''' give String.Empty, never Nothing.
    ''' </summary>
    Private Function GetValue(ByVal component As Component, ByVal element As XElement) As String
        Dim result As Object = Nothing

        Select Case element.Name.LocalName

            Case "Parameter"

                'use ParameterRef to find the ParameterDefinition
                'use ParameterDefinition.ParameterPath to find the value of the parameter in the component
                Dim readParentValueIfEmpty As Boolean = False
                ' Text that VB cannot convert to Boolean throws here.
                If Not String.IsNullOrEmpty(element.@UseParentValueWhenEmpty) Then
                    readParentValueIfEmpty = CType(element.@UseParentValueWhenEmpty, Boolean)
                End If

                ' Parameter definitions are searched anywhere in the XML document that holds
                ' the naming element. The element must belong to a document, and with no
                ' matching definition the part is empty.
                Dim parameterDefinitionNodes = From n In element.Document...<pd:ParameterDefinition> _
                                    Where n.@Id = element.@ParameterRef _
                                    Select n

                Dim parameterValue As ParameterValue = ParameterValue.Empty
                If parameterDefinitionNodes.Count > 0 Then
                    Dim parameterPath As String = parameterDefinitionNodes.First.@ParameterPath
                    If Not String.IsNullOrEmpty(parameterPath) Then
                        parameterValue = component(parameterPath).Value
                        result = parameterValue.EvaluatedValue
                    End If
                    ' When UseParentValueWhenEmpty is true, an empty own value is replaced by
                    ' the value of the nearest ancestor that has a non-empty one. If no
                    ' ancestor has one, the part stays empty.
                    If parameterValue.Equals(ParameterValue.Empty) Or (parameterValue.EvaluatedValue Is Nothing OrElse String.IsNullOrEmpty(CType(parameterValue.EvaluatedValue, String))) Then
                        result = Nothing
                        If readParentValueIfEmpty And component.ParentComponent IsNot Nothing Then

                            Dim parent As Component = component.ParentComponent
                            While parent IsNot Nothing
                                result = parent(parameterPath).Value
                                If result IsNot Nothing AndAlso String.IsNullOrEmpty(result.ToString) Then
                                    result = ParameterValue.Empty
                                End If
                                If result.Equals(ParameterValue.Empty) Then
                                    result = Nothing
                                Else
                                    Exit While
                                End If
                                parent = parent.ParentComponent
                            End While
                        Else
                            result = Nothing
                        End If
                    End If
                End If

            Case "String"
                result = element.@Value

            Case "Separator"
                result = element.@Value

            Case "DirectorySeparator"
                result = System.IO.Path.DirectorySeparatorChar

                'Producing the value of the child component name would require us to drill down into the component and find the lowest level child component. This would be possible with vertically structured files, but would not always produce the correct value with trouble shooter data (where the first child component may not nessecarily be the one we want to use to build a path with).
                'The Originating Value will essentially be the value the that root component has, which should give us some value to work with.
            Case "ParentValue"
                Dim referencedDocumentType As DocumentType = component.ReferencedDocument.Type
                Select Case referencedDocumentType
                    ' A top component takes the name of its first child's referenced document.
                    ' With no children the part is empty.
                    Case DocumentType.TopComponent
                        'Value should be one of the next level's child components
                        'child component name, append it to a directory name, the grandchild component name, then the file name.
                        If component.ChildComponents.Count > 0 Then
                            result = GetProposedParentComponentName(component.ChildComponents.First)
                        End If
                    ' Other document types use their own referenced document name, but only
                    ' when the component has a parent. Otherwise the part is empty.
                    Case Else
                        If component.ParentComponent IsNot Nothing Then
                            result = GetProposedParentComponentName(component)
                        End If
                End Select
            Case "OriginalValue"
                'If parent value = parent component name and original value = original file name, then this results in the original directory and file names being reconstructed.
                'But if you turn off a definition object for directory name or file name, then the resulting propertly generated will be a cleaner renaming of the file.
                '*See trouble shooter cad generated data for example.
                result = IO.Path.GetFileNameWithoutExtension(component.ReferencedDocument.FileName)
        End Select

        If result IsNot Nothing Then
            Return result.ToString
        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' True when at least one direct child FileNameDefinition has this Id.
    ''' </summary>
    Public Function FileNameDefinitionExists(ByVal definitionId As String) As Boolean
        Dim fileNameDefinitionNodes = From e In Me._fileNameSource.<fn:FileNameDefinition> _
            Where e.@Id = definitionId _
            Select e

        If fileNameDefinitionNodes.Count > 0 Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when at least one direct child DirectoryNameDefinition has this Id.
    ''' </summary>
    Public Function DirectoryNameDefinitionExists(ByVal definitionId As String) As Boolean
        Dim directoryNameDefinitionNodes = From e In Me._directoryNameSource.<fn:DirectoryNameDefinition> _
                                    Where e.@Id = definitionId _
                                    Select e

        If directoryNameDefinitionNodes.Count > 0 Then
            Return True
        End If
        Return False
    End Function


End Class
