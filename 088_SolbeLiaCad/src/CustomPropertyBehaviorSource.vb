Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Configuration behavior source for custom properties.
''' </summary>
Public Class CustomPropertyBehaviorSource
    Inherits ConfigurationSpecificitySource

    Friend Const ParameterPath As String = "ObveVikConfigurationBehavior@CustomProperties"
    Friend Const LegacyParameterPath As String = "CW_ConfigSpecific@CustomProperties"

    ''' <summary>
    ''' Cached after the first read or write. Nothing means the document has not been consulted
    ''' yet.
    ''' </summary>
    Private _behavior As ConfigurationSpecificity?

    ''' <summary>
    ''' Creates a configuration behavior source for the custom properties.
    ''' </summary>
    ''' <param name="doc">Document containing the custom propertioes.</param>
    Public Sub New(doc As IDocument)
        MyBase.New(doc)
    End Sub

    ''' <inheritdoc />
    Public Overrides Property ConfigurationSpecificity As ConfigurationSpecificity
        Get
            ' Lookup order is the current parameter, then the legacy parameter at the root,
            ' then the legacy parameter for the active configuration. The first non-empty
            ' value wins.
            If _behavior Is Nothing Then
                Dim sBehavior As String = Me.Document.Parameter(ParameterPath).Value
                If String.IsNullOrEmpty(sBehavior) Then

                    'Resxorting to the legacy parameters
                    'In 4.2, the general behavior was written to CW_ConfigSpecific@CustomProperties
                    'In the middle of the 4.2 timeline, we decided that the specific configuration name
                    'should be included, but only if the user changes the behavior.
                    'In CATCustomProperty.CheckAttributeBehavior, the two different behaviors at different V42
                    'releases was:
                    'Initial writing to the root label: CW_ConfigSpecific@CustomProperties = YES
                    'When a value was changed:          CW_ConfigSpecific@CustomProperties@ConfigurationName = YES
                    'The problem with this is that if a property is first written to a configuration and then 
                    'is changed in the root, the value in the configuration will override the current value.
                    'To mitigate this problem, Each attribute should be looking up in all three locations:
                    '1. CW_ConfigSpecific@CustomProperties@ConfigurationName
                    '2. CW_ConfigSpecific@CustomProperties
                    '3. CW_ConfigSpecific@CustomProperties@[Root] // This happens when you access the root in a configuration
                    sBehavior = Me.Document.Parameter(LegacyParameterPath).Value
                    If String.IsNullOrEmpty(sBehavior) Then
                        sBehavior = Me.Document.Parameter(LegacyParameterPath, Document.ActiveConfigurationName).Value
                    End If

                    ' Legacy values map as follows: empty to None, exactly "YES"
                    ' (case-sensitive) to ActiveConfiguration, and any other text to
                    ' AllConfigurations.
                    If String.IsNullOrEmpty(sBehavior) Then
                        'Default: This is how it is implemented in CATCustomProperty
                        _behavior = ConfigurationSpecificity.Default
                    ElseIf sBehavior.Equals("YES") Then
                        'This behavior was the one you got if you specificly changed 
                        'a value in a configuration.
                        _behavior = ConfigurationSpecificity.Specific
                    Else
                        'This is the behavior that happens if you define it
                        'on the root label.
                        _behavior = ConfigurationSpecificity.Generic
                    End If
                Else
                    Try
                        ' Parse ignores case. A value that names no member falls back to
                        ' AllConfigurations instead of throwing.
                        _behavior = ConfigurationSpecificity.Parse(GetType(ConfigurationSpecificity), sBehavior, True)
                    Catch ex As Exception
                        _behavior = ConfigurationSpecificity.Generic
                    End Try
                End If
            End If
            Return _behavior
        End Get
        Set(value As ConfigurationSpecificity)
            ' Writes the current parameter and blanks both legacy locations, so no stale
            ' legacy value is left alongside the new one.
            _behavior = value
            Me.Document.Parameter(ParameterPath).Value = value
            Me.Document.Parameter(LegacyParameterPath).Value = String.Empty
            Me.Document.Parameter(LegacyParameterPath, Document.ActiveConfigurationName).Value = String.Empty
        End Set
    End Property

    ''' <inheritdoc />
    Public Overrides ReadOnly Property IsBehaviorAvailable As Boolean
        Get
            'The source is a property of the document, so it is always available.
            'If it is not configured, ConfigurationSpecificity will be 
            'SolbeLia.Interfaces.Cad.ConfigurationSpecificity.Default.
            Return True
        End Get
    End Property

    ''' <inheritdoc />
    Public Overrides Sub RemoveConfigurationSpecificity()
        ' Blanks all three locations, so a newly created source reads the behavior as None.
        Me.Document.Parameter(ParameterPath).Value = String.Empty
        Me.Document.Parameter(LegacyParameterPath).Value = String.Empty
        Me.Document.Parameter(LegacyParameterPath, Document.ActiveConfigurationName).Value = String.Empty
        _behavior = Nothing
    End Sub
End Class
