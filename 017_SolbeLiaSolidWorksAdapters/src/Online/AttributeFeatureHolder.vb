' Stores named string parameters, per configuration, as XML text inside a SolidWorks attribute
' attached to a feature. The XmlDocument property parses the attribute's Data parameter on first
' use and caches the result. GetParameters, GetParameterValue and SetParameterValue all query that
' cached tree. Its root holds Configuration elements keyed by a Name attribute, and each of those
' holds Data elements keyed by parameter name. SetParameterValue edits the tree, creating the
' attribute when none exists, and writes the whole tree back to the Data parameter.
' CloseConnection and Dispose drop both caches, so the next read reparses the stored text from the
' model.
Option Explicit On
Option Strict On

Imports System.Xml
Imports SwApp = SolidWorks.Interop.sldworks
Imports swconst = SolidWorks.Interop.swconst
Imports System.Xml.Linq
Imports SolbeLia.Library.Diagnostics
Imports SolbeLia.Interfaces

Namespace Online

    ''' <summary>
    ''' Provides methods to access generic Feature Parameters.
    ''' </summary>
    Public Class AttributeFeatureHolder
        Inherits OnlineFeatureHolder

        ''' <summary>
        ''' Attribute instance on the feature. GetXmlDocument sets it as a side effect of its
        ''' lookup, and SetParameterValue looks it up or creates it before writing.
        ''' </summary>
        Private _attributeInstance As SwApp.Attribute
        ''' <summary>
        ''' Cached parse of the attribute text. Edits made by SetParameterValue accumulate here
        ''' until CloseConnection or Dispose clears it.
        ''' </summary>
        Private _xmlDocument As XDocument

        Friend Sub New(ByVal key As IFeatureInfo, ByVal parentDocument As DocumentHolder, ByVal parentFeature As FeatureHolder, ByVal feature As SwApp.Feature)
            MyBase.New(key, parentDocument, parentFeature, feature)
        End Sub

        Public ReadOnly Property XmlDocument() As XDocument
            Get
                ' The tree is parsed once, and later reads return the same tree, including edits
                ' made by SetParameterValue.
                If _xmlDocument Is Nothing Then
                    _xmlDocument = GetXmlDocument()
                End If
                Return _xmlDocument
            End Get
        End Property

        Private Function GetXmlDocument() As XDocument

            'Private Namespace Schema
            Dim dataNamespace As XNamespace = "http://www.solbelia.com/ObveVik/AttributeData.xsd"

            Dim cwdataName As XName = dataNamespace.GetName("CWData")
            Dim cwadName As XName = System.Xml.Linq.XNamespace.Xmlns.GetName("cwad")

            StructuredTraceSource.Instance.Enter()

            ' The fallback is an XML declaration plus an empty CWData root in the attribute
            ' namespace, with an explicit cwad prefix declaration so the root serializes with the
            ' cwad prefix.
            GetXmlDocument = New XDocument( _
                New XDeclaration("1.0", "utf-8", Nothing), _
                New XElement(cwdataName, New XAttribute(cwadName, dataNamespace)))

            StructuredTraceSource.Instance.TraceInformation("Parsing XML data in Attribute")
            ' Without a feature the default root is returned and the cached attribute is left as
            ' it was. Otherwise the lookup also caches the attribute instance, which is Nothing
            ' when the feature carries none.
            If Feature IsNot Nothing Then
                Dim entity As SwApp.Entity = DirectCast(Feature, SwApp.Entity)
                _attributeInstance = CType( _
                    entity.FindAttribute(DocumentDataAdapter.AttributeDefinition, 0), SwApp.Attribute)

                If _attributeInstance IsNot Nothing Then
                    ' Once the attribute is found, its Data parameter is read without a check; its
                    ' string holds the whole tree as last written by SetParameterValue.
                    Dim parameter As SwApp.Parameter = CType(_attributeInstance.GetParameter("Data"), SwApp.Parameter)
                    Dim userSectionStringValue As String = parameter.GetStringValue
                    ' Stored text is parsed only if it is non-empty and does not contain the bare
                    ' CWData start tag. Any other text leaves the empty
                    ' default root in place.
                    If Not String.IsNullOrEmpty(userSectionStringValue) AndAlso Not userSectionStringValue.Contains("<CWData>") Then
                        Try
                            ' The parsed document replaces the default, so its root is whatever
                            ' element the stored text starts with.
                            GetXmlDocument = XDocument.Parse(userSectionStringValue)
                        Catch ex As XmlException
                            ' Malformed text is only traced, and the caller still gets the empty
                            ' default root; a later SetParameterValue then writes that root plus
                            ' the new value over the stored text.
                            StructuredTraceSource.Instance.TraceData(TraceEventType.Error, 1, String.Format("Failed to read XML data from Attribute: {0}", ex.Message))
                        End Try
                    End If
                End If
            End If
            StructuredTraceSource.Instance.TraceInformation("Finished parsing XML data in Attribute")
            StructuredTraceSource.Instance.Leave()
        End Function

        ''' <summary>
        ''' Retrieves the parameters available for this feature. Optional.
        ''' </summary>
        ''' <returns>An array of <see cref="IParameterInfo" /> objects containing information about the available parameters.</returns>
        Public Overrides Function GetParameters() As ParameterInfoCollection

            'Private Namespace Schema
            Dim attributeSchema As XNamespace = "http://www.solbelia.com/ObveVik/AttributeData.xsd"
            Dim configurationName As XName = attributeSchema.GetName("Configuration")
            Dim dataName As XName = attributeSchema.GetName("Data")
            Dim noNamespace As XNamespace = ""
            Dim nameName As XName = noNamespace.GetName("Name")

            GetParameters = New ParameterInfoCollection()

            ' Collects the Name of every Data element under every Configuration child of the root
            ' and drops duplicates, so Width stored in both Default and Alt yields one Width
            ' entry. Each Data element needs an unqualified Name attribute, because its value is
            ' read without a null check.
            Dim parameterNames As IEnumerable(Of String) = (From xml In XmlDocument.Root.Elements(configurationName).Elements(dataName) Select xml.Attribute(nameName).Value).Distinct()

            For Each parameterName As String In parameterNames
                ' Every parameter is typed as a string and identified as its name, an at sign,
                ' then the feature info name, e.g. Width@Hole1.
                GetParameters.Add(New ParameterInfo(parameterName, parameterName & "@" & Info.Name, ParameterType.[String], Nothing, Me.Info, True))
            Next

        End Function

        ''' <summary>
        ''' Gets the value for the specified parameter of this [feature/component]
        ''' </summary>
        ''' <param name="parameter">The parameter to be retrieved</param>
        ''' <param name="configuration">The configuration for which the parameter is being read. This is especially important if the value may change between configurations.</param>
        ''' <returns>The current parameter value as a string.</returns>
        Public Overrides Function GetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo) As ParameterValue

            'Private Namespace Schema
            Dim attributeSchema As XNamespace = "http://www.solbelia.com/ObveVik/AttributeData.xsd"
            Dim configurationName As XName = attributeSchema.GetName("Configuration")
            Dim noNamespace As XNamespace = ""
            Dim nameName As XName = noNamespace.GetName("Name")
            Dim dataName As XName = attributeSchema.GetName("Data")

            StructuredTraceSource.Instance.Enter()

            ' Stays Empty when either the configuration or the parameter is not found.
            GetParameterValue = ParameterValue.Empty

            StructuredTraceSource.Instance.TraceInformation("Reading parameter {0} value from Attribute", parameter.Name)

            ' A Nothing configuration maps to the empty name, which matches the Configuration
            ' element that SetParameterValue creates for a Nothing configuration.
            Dim configurationNameString As String = String.Empty
            If configuration IsNot Nothing Then
                configurationNameString = configuration.Name
            End If

            ' String.Equals compares ordinally and case-sensitively, and only the first matching
            ' Configuration element is used.
            Dim configurationNode As IEnumerable(Of XElement) = From xml In XmlDocument.Root.Elements(configurationName) Where (xml.Attribute(nameName).Value.Equals(configurationNameString)) Select xml
            If configurationNode.Count > 0 Then
                Dim dataNode As IEnumerable(Of XElement) = From xml In configurationNode(0).Elements(dataName) Where (xml.Attribute(nameName).Value.Equals(parameter.Name)) Select xml
                If dataNode.Count > 0 Then
                    ' Value returns the element's unescaped text content, which is the Expression
                    ' last stored for this parameter.
                    GetParameterValue.EvaluatedValue = dataNode(0).Value
                Else
                    ' ParameterLinks falls back to a DimLinks entry in the same configuration when
                    ' no Data element carries that name.
                    If parameter.Name = "ParameterLinks" Then
                        dataNode = From xml In configurationNode(0).Elements(dataName) Where (xml.Attribute(nameName).Value.Equals("DimLinks")) Select xml
                        If dataNode.Count > 0 Then
                            ' A default namespace declaration is appended after every occurrence
                            ' of <DimLinks, so <DimLinks><L/></DimLinks> gains the declaration on
                            ' its start tag only. The closing tag reads </DimLinks and is not
                            ' matched.
                            GetParameterValue.EvaluatedValue = dataNode(0).Value.Replace("<DimLinks", "<DimLinks xmlns=" & Chr(34) & "http://www.solbelia.com/Schemas/Cad/ParameterLink.2007.3.2.xsd" & Chr(34))
                        End If
                    End If
                End If
            End If

            StructuredTraceSource.Instance.TraceInformation("Finished reading parameter value from Attribute")
            StructuredTraceSource.Instance.Leave()

        End Function

        ''' <summary>
        ''' Sets the value for the specified parameter of this [feature/component]
        ''' </summary>
        ''' <param name="parameter">The parameter to be set.</param>
        ''' <param name="configuration">The configuration for which the parameter is being set. This is especially important if the value may change between configurations.</param>
        ''' <param name="newValue">The new value for the parameter.</param>
        Public Overrides Function SetParameterValue(ByVal parameter As IParameterInfo, ByVal configuration As IConfigurationInfo, ByVal newValue As ParameterValue) As Boolean

            'Private Namespace Schema
            Dim attributeSchema As XNamespace = "http://www.solbelia.com/ObveVik/AttributeData.xsd"
            Dim configurationName As XName = attributeSchema.GetName("Configuration")
            Dim noNamespace As XNamespace = ""
            Dim nameName As XName = noNamespace.GetName("Name")
            Dim cwadName As XName = System.Xml.Linq.XNamespace.Xmlns.GetName("cwad")
            Dim dataName As XName = attributeSchema.GetName("Data")

            ' IsBusy stays True for the whole write and is reset in the Finally block even when a
            ' call throws.
            IsBusy = True

            Try
                StructuredTraceSource.Instance.Enter()

                StructuredTraceSource.Instance.TraceInformation("Setting parameter {0} value to Attribute", parameter.Name)

                Dim userSection As SwApp.Parameter = Nothing
                Dim configurationNameString As String = String.Empty
                If configuration IsNot Nothing Then
                    configurationNameString = configuration.Name
                End If

                ' The attribute is not cached if XmlDocument was never read or a reset cleared it.
                ' In that case it is looked up again and, if still absent, created on the feature
                ' for all configurations under a name from GetValidAttributeFeatureName.
                If _attributeInstance Is Nothing Then
                    Dim entity As SwApp.Entity = DirectCast(Feature, SwApp.Entity)
                    _attributeInstance = CType(entity.FindAttribute(DocumentDataAdapter.AttributeDefinition, 0), SwApp.Attribute)
                    If _attributeInstance Is Nothing Then
                        Dim attributeValidName As String = GetValidAttributeFeatureName(DirectCast(ParentDocument, OnlineDocumentHolder).Document)
                        _attributeInstance = DocumentDataAdapter.AttributeDefinition.CreateInstance5(DirectCast(ParentDocument, OnlineDocumentHolder).Document, Feature, attributeValidName, 0, CInt(swconst.swInConfigurationOpts_e.swAllConfiguration))
                    End If
                End If
                ' The Data parameter is the single string slot that holds the full serialized tree
                ' for every configuration.
                userSection = CType(_attributeInstance.GetParameter("Data"), SwApp.Parameter)

                ' A new Configuration element, carrying its own cwad prefix declaration, is added
                ' only when no element with this name exists; otherwise the first existing one is
                ' reused.
                Dim configurationNode As XElement = New XElement(configurationName, _
                                                    New XAttribute(nameName, configurationNameString), New XAttribute(cwadName, attributeSchema))
                ' Reading XmlDocument here loads the stored tree on first use, so existing entries
                ' for other parameters and configurations are kept rather than replaced.
                Dim existingConfigurationNodes As IEnumerable(Of XElement) = From xml In XmlDocument.Root.Elements(configurationName) Where (xml.Attribute(nameName).Value.Equals(configurationNameString)) Select xml
                If existingConfigurationNodes.Count > 0 Then
                    configurationNode = existingConfigurationNodes(0)
                Else
                    XmlDocument.Root.Add(configurationNode)
                End If

                'create new dataNode and if exists update it, otherwise add it to the configuration 
                Dim propertyNode As XElement = New XElement(dataName, _
                                               New XAttribute(nameName, parameter.Name), New XAttribute(cwadName, attributeSchema))
                ' Same find-or-add rule for the Data element inside the chosen configuration,
                ' keyed by parameter name.
                Dim existingPropertyNodes As IEnumerable(Of XElement) = From xml In configurationNode.Elements(dataName) Where (xml.Attribute(nameName).Value.Equals(parameter.Name)) Select xml
                If existingPropertyNodes.Count > 0 Then
                    propertyNode = existingPropertyNodes(0)
                Else
                    configurationNode.Add(propertyNode)
                End If

                ' Setting Value replaces the element's content with plain text and escapes markup,
                ' so an expression like <a/> is stored as text, not as child elements.
                propertyNode.Value = newValue.Expression

                ' The whole tree is written back on every call. XDocument.ToString omits the XML
                ' declaration. The text applies to all configurations because per-configuration
                ' values live inside the XML itself.
                userSection.SetStringValue2(XmlDocument.ToString, CInt(swconst.swInConfigurationOpts_e.swAllConfiguration), String.Empty)
                ' Marks the model as modified so the attribute change is saved with the document.
                DirectCast(ParentDocument, OnlineDocumentHolder).Document.SetSaveFlag()

            Finally
                StructuredTraceSource.Instance.TraceInformation("Finished setting parameter value to Attribute")
                StructuredTraceSource.Instance.Leave()
                IsBusy = False
            End Try

            ' True is returned whenever no exception escapes; a failure propagates to the caller
            ' after the Finally block runs.
            Return True
        End Function

        ''' <summary>
        ''' Clearing both caches after the base call makes the next access reread the attribute from
        ''' the model.
        ''' </summary>
        Public Overrides Function CloseConnection() As Boolean

            CloseConnection = MyBase.CloseConnection()

            _attributeInstance = Nothing
            _xmlDocument = Nothing

        End Function

        ''' <summary>
        ''' Attribute features report no child features.
        ''' </summary>
        Public Overrides Function GetFeatures() As FeatureInfoCollection
            Return New FeatureInfoCollection
        End Function

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            MyBase.Dispose(disposing)
            ' Both caches are dropped after base disposal, as in CloseConnection.
            _attributeInstance = Nothing
            _xmlDocument = Nothing
        End Sub

    End Class

End Namespace
