Imports System.Xml.Linq
Imports SolbeLia.Interfaces.Cad
Imports <xmlns:cwad="http://www.solbelia.com/Schemas/ObveVik/AttributeData.xsd">

''' <summary>
''' Configuration behavior source for attributes. It is stored as Options XML in the
''' Options@Attributes parameter, with one Option element per setting.
''' </summary>
Public Class AttributeBehaviorSource
    Inherits ConfigurationSpecificitySource

    Friend Const ParameterPath = "Options@Attributes"

    Private _behavior As ConfigurationSpecificity?

    ''' <summary>
    ''' Creates a configuration behavior source for the attributes.
    ''' </summary>
    ''' <param name="doc">Document containing the attributes.</param>
    Public Sub New(doc As IDocument)
        MyBase.New(doc)
    End Sub

    ''' <inheritdoc/>
    Public Overrides Property ConfigurationSpecificity As ConfigurationSpecificity
        Get
            If _behavior Is Nothing Then
                ' Used when no Configuration option exists, also when the options XML is empty
                ' or removed. The stored text "This Configuration" maps to ActiveConfiguration.
                ' Any other value must be a member name matched case-sensitively, or Parse throws.
                Dim behavior = ConfigurationSpecificity.Generic
                Dim options = (From e In ReadOptionsXmlFromParameter().Elements().<cwad:Option>
                               Where (e.@Name = "Configuration")
                               Select e)
                If options.Count > 0 Then
                    Dim valueString = options(0).@Value
                    If valueString = "This Configuration" Then
                        behavior = ConfigurationSpecificity.Specific
                    Else
                        behavior = ConfigurationSpecificity.Parse(GetType(ConfigurationSpecificity), valueString)
                    End If
                End If
                _behavior = behavior
            End If
            Return _behavior
        End Get
        Set(value As ConfigurationSpecificity)
            _behavior = value
            Dim xDoc = ReadOptionsXmlFromParameter()
            ' An empty parameter yields an XDocument with no root, so a new Options root is
            ' created before the option is added.
            If xDoc Is Nothing OrElse xDoc.Root Is Nothing Then
                xDoc = <?xml version="1.0" encoding="UTF-8"?>
                           <cwad:Options/>
            End If

            Const name As String = "Configuration"
            Dim configs = (From e In xDoc.Root.<cwad:Option>
                           Where (e.@Name = name)
                           Select e)
            Dim config = <cwad:Option Name=<%= name %>/>
            ' Reuses the first existing Configuration option, so repeated writes update it
            ' instead of adding duplicates.
            If configs.Count > 0 Then
                config = configs(0)
            Else
                xDoc.Root.Add(config)
            End If

            ' Stores the member name, for example ActiveConfiguration, which the getter parses
            ' back. The whole XML text then replaces the parameter value.
            config.@Value = value.ToString()
            Document.Parameter(ParameterPath).Value = xDoc.ToString()
        End Set
    End Property

    ''' <inheritdoc/>
    Public Overrides ReadOnly Property IsBehaviorAvailable As Boolean
        Get
            'If the XML root is not there, the feature has never been used.
            Return ReadOptionsXmlFromParameter().Root IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Never returns Nothing. A missing or empty parameter gives a document whose Root is
    ''' Nothing, and malformed text makes XDocument.Parse throw.
    ''' </summary>
    Private Function ReadOptionsXmlFromParameter() As XDocument
        Dim doc As XDocument = New XDocument()
        'Any null check of this parameter should
        'check the Value of the parameter as well
        Dim parameterText As String = String.Empty
        If (Document.Parameter(ParameterPath)) IsNot Nothing Then
            parameterText = Document.Parameter(ParameterPath).Value
        End If

        If Not String.IsNullOrEmpty(parameterText) Then
            'This is a fix to work around a bug in V4.1.0
            'Both saved a version with the wrong namespace.
            If parameterText.Contains("<Options>") Then
                ' Gives an Options root with no namespace a default namespace before parsing.
                parameterText = parameterText.Replace("<Options>", "<Options xmlns=""http://www.solbelia.com/Schemas/ObveVik/AttributeData.xsd"">")
            End If
            doc = XDocument.Parse(parameterText)
        End If

        Return doc
    End Function

    ''' <inheritdoc />
    Public Overrides Sub RemoveConfigurationSpecificity()
        ' Blanks the whole options XML, so IsBehaviorAvailable reports False afterwards.
        Document.Parameter(ParameterPath).Value = String.Empty
        _behavior = Nothing
    End Sub
End Class
