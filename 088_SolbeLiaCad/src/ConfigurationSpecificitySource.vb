Imports SolbeLia.Interfaces.Cad

''' <summary>
''' Base class for a configuration specificity source.
''' </summary>
Public MustInherit Class ConfigurationSpecificitySource
    Implements IConfigurationSpecificitySource

    ''' <summary>
    ''' Gets the configuration specificity of the source.
    ''' </summary>
    ''' <value>The configuration specificity.</value>
    Public MustOverride Property ConfigurationSpecificity As ConfigurationSpecificity Implements IConfigurationSpecificitySource.ConfigurationSpecificity

    ''' <summary>
    ''' Gets if the behavior is available for the document.
    ''' </summary>
    ''' <value><c>True</c> if the behavior is available; <c>false</c> otherwise.</value>
    Public MustOverride ReadOnly Property IsBehaviorAvailable As Boolean Implements IConfigurationSpecificitySource.IsBehaviorAvailable

    ''' <summary>
    ''' Held for the lifetime of the source. Subclasses reach their parameters only through the
    ''' protected Document property.
    ''' </summary>
    Private _doc As IDocument

    ''' <summary>
    ''' Removes a configuration specificity if this property is available.
    ''' Compared to setting the configuration specificity to
    ''' ConfigurationSpecificity.None using the ConfigurationSpecificity property
    ''' this method will not create the property if it does not exist.
    ''' </summary>
    Public MustOverride Sub RemoveConfigurationSpecificity() Implements IConfigurationSpecificitySource.RemoveConfigurationSpecificity

    ''' <summary>
    ''' Creates a configuration specificity source for the current document.
    ''' </summary>
    ''' <param name="doc">Document containing the property.</param>
    Public Sub New(doc As IDocument)
        ' A null document is stored as given and fails only when a subclass first reads or
        ' writes a parameter.
        _doc = doc
    End Sub

    ''' <summary>
    ''' Gets the current document.
    ''' </summary>
    Protected ReadOnly Property Document As IDocument
        Get
            Return _doc
        End Get
    End Property
End Class
