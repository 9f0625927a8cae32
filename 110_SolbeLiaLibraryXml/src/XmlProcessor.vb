Imports System.Collections.Specialized
Imports System.IO
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.XPath
Imports System.Xml.Xsl

''' <summary>
''' Loading, transforming, validating and tidying XML.
''' </summary>
Public NotInheritable Class XmlProcessor

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Loads an XML document embedded in <paramref name="assembly"/>. The name is matched against the
    ''' end of the manifest resource name, so "PropertiesMode.xslt" finds
    ''' "SolbeLia.ObveVik.PropertiesMode.xslt".
    ''' </summary>
    Public Shared Function GetXmlDocumentFromResource(assembly As Assembly, name As String) As XmlDocument
        Dim resourceName As String = assembly.GetManifestResourceNames().FirstOrDefault(
            Function(n) n.Equals(name, StringComparison.OrdinalIgnoreCase) OrElse n.EndsWith("." & name, StringComparison.OrdinalIgnoreCase))
        If resourceName Is Nothing Then
            Throw New ArgumentException(String.Format("The resource {0} is not in {1}.", name, assembly.FullName), "name")
        End If
        Dim document As New XmlDocument
        Using stream As Stream = assembly.GetManifestResourceStream(resourceName)
            document.Load(stream)
        End Using
        Return document
    End Function

    ''' <summary>
    ''' Loads an XML document embedded in the assembly that declares the type of
    ''' <paramref name="owner"/>.
    ''' </summary>
    Public Shared Function GetXmlDocumentFromResource(owner As Object, name As String) As XmlDocument
        Return GetXmlDocumentFromResource(owner.GetType().Assembly, name)
    End Function

    ''' <summary>
    ''' Applies the XSLT <paramref name="styleSheet"/> to <paramref name="source"/>. The result is an
    ''' <see cref="XmlDocument"/>.
    ''' </summary>
    Public Shared Function TransformXml(source As IXPathNavigable, styleSheet As IXPathNavigable, Optional arguments As XsltArgumentList = Nothing) As IXPathNavigable
        Dim transform As New XslCompiledTransform
        transform.Load(styleSheet)
        Dim result As New XmlDocument
        Using stream As New MemoryStream
            transform.Transform(source, arguments, stream)
            stream.Position = 0
            result.Load(stream)
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Validates <paramref name="document"/> against <paramref name="schemas"/>. Only errors count;
    ''' warnings, such as an element the schemas do not declare, are not reported.
    ''' </summary>
    Public Shared Function ValidateXml(document As IXPathNavigable, schemas As XmlSchemaSet) As XmlValidationResult
        Dim result As New XmlValidationResult
        Dim settings As New XmlReaderSettings
        settings.ValidationType = ValidationType.Schema
        settings.Schemas = schemas
        AddHandler settings.ValidationEventHandler,
            Sub(sender As Object, e As ValidationEventArgs)
                If e.Severity = XmlSeverityType.Error Then
                    result.Errors.Add(e.Message)
                End If
            End Sub
        Using reader As XmlReader = XmlReader.Create(New StringReader(document.CreateNavigator().OuterXml), settings)
            While reader.Read()
            End While
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Removes, from <paramref name="element"/> and its descendants, the namespace declarations that
    ''' an ancestor already makes with the same prefix and namespace. Names stay as they are.
    ''' </summary>
    Public Shared Sub RemoveNamespaceDeclarations(element As XElement)
        For Each e As XElement In element.DescendantsAndSelf().ToList()
            If e.Parent Is Nothing Then
                Continue For
            End If
            For Each declaration As XAttribute In e.Attributes().Where(Function(a) a.IsNamespaceDeclaration).ToList()
                Dim inScope As XNamespace
                If declaration.Name.Namespace = XNamespace.None Then
                    inScope = e.Parent.GetDefaultNamespace()
                Else
                    inScope = e.Parent.GetNamespaceOfPrefix(declaration.Name.LocalName)
                End If
                If inScope IsNot Nothing AndAlso inScope.NamespaceName = declaration.Value Then
                    declaration.Remove()
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Removes the prefixed namespace declarations (xmlns:p) from <paramref name="element"/> and its
    ''' descendants, so that elements are written with default namespace declarations.
    ''' </summary>
    Public Shared Sub RemoveNamespacePrefixes(element As XElement)
        For Each e As XElement In element.DescendantsAndSelf().ToList()
            e.Attributes().Where(Function(a) a.IsNamespaceDeclaration AndAlso a.Name.Namespace = XNamespace.Xmlns).Remove()
        Next
    End Sub

End Class

''' <summary>
''' The outcome of <see cref="XmlProcessor.ValidateXml"/>.
''' </summary>
Public Class XmlValidationResult
    Private _errors As New StringCollection

    Public ReadOnly Property IsValid As Boolean
        Get
            Return _errors.Count = 0
        End Get
    End Property

    Public ReadOnly Property Errors As StringCollection
        Get
            Return _errors
        End Get
    End Property
End Class

Public Module XmlExtensions

    ''' <summary>
    ''' A copy of <paramref name="element"/> as an <see cref="XmlDocument"/>, for XPath and XSLT.
    ''' </summary>
    <Extension()>
    Public Function ToXPathNavigable(element As XElement) As IXPathNavigable
        Dim document As New XmlDocument
        Using reader As XmlReader = element.CreateReader()
            document.Load(reader)
        End Using
        Return document
    End Function

End Module
