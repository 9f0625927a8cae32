Imports System.Reflection
Imports System.Xml.XPath

''' <summary>
''' Gives the style sheet that converts a document from one version of its family to the next.
''' </summary>
Public Interface IStyleSheetSource
    Function GetStyleSheet(source As DocumentVersionDefinition, target As DocumentVersionDefinition) As IXPathNavigable
End Interface

''' <summary>
''' Reads conversion style sheets embedded in an assembly, named Name.SourceVersion.To.TargetVersion.xslt,
''' for example ReleaseNotes.1.0.0.To.1.1.0.xslt.
''' </summary>
Public Class ResourceStyleSheetSource
    Implements IStyleSheetSource

    Private _assembly As Assembly

    Public Sub New(assembly As Assembly)
        _assembly = assembly
    End Sub

    ''' <summary>
    ''' Uses the assembly that declares the type of <paramref name="owner"/>.
    ''' </summary>
    Public Sub New(owner As Object)
        Me.New(owner.GetType().Assembly)
    End Sub

    Public Function GetStyleSheet(source As DocumentVersionDefinition, target As DocumentVersionDefinition) As IXPathNavigable Implements IStyleSheetSource.GetStyleSheet
        Return XmlProcessor.GetXmlDocumentFromResource(_assembly, String.Format("{0}.{1}.To.{2}.xslt", source.Name, source.Version, target.Version))
    End Function
End Class
