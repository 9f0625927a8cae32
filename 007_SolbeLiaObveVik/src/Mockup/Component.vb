Imports SolbeLia.Interfaces.Cad
Namespace SolbeLia.ObveVik.Mockup
    ''' <summary>
    ''' Represent a component in an assembly.
    ''' It can be a component currently loaded into memory or 
    ''' just a reference to a white component which might or not
    ''' be loaded in memory yet.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Component

        ''' <summary>
        ''' internal constructor
        ''' </summary>
        ''' <param name="document"></param>
        ''' <param name="reference"></param>
        Friend Sub New(ByVal document As IDocument, ByVal reference As IDocumentReference)
            ' Only document is required. A Nothing reference means the component stands for the
            ' active document itself, not a placement in a parent assembly.
            If document Is Nothing Then
                Throw New ArgumentNullException("document")
            End If

            _reference = reference
            _document = document
            ' The configuration names are copied once here, so configurations added to or removed
            ' from the document later do not show up in ConfigurationNames.
            _configurationNames = _document.Configurations.Keys.ToList

            ' The count starts at one, and only the InstanceCount setter changes it afterwards.
            _instanceCount = 1

        End Sub

        Private _reference As IDocumentReference
        Private _document As IDocument

        ''' <summary>
        ''' Gets the unique id of the component.
        ''' </summary>
        ''' <value>A <see cref="System.String"/> that is the unique id of the component</value>
        Public ReadOnly Property Id As String
            Get
                ' Folder and extension are dropped, so "C:\a\Bracket.part" and "D:\b\Bracket.part"
                ' both give the Id "Bracket".
                Return System.IO.Path.GetFileNameWithoutExtension(_document.FileName)
            End Get
        End Property

        ''' <summary>
        ''' Gets the component reference. If the reference is nothing 
        ''' then the component represent the active document at the level 
        ''' of the assembly. 
        ''' </summary>
        ''' <value> The <see cref="IDocumentReference"/> that represent 
        ''' the reference to the component in the parent assembly; 
        ''' <c>NOTHING</c> if the component is representing the active document
        ''' at the level of the assembly. </value>
        Public ReadOnly Property Reference As IDocumentReference
            Get
                Return _reference
            End Get
        End Property

        ''' <summary>
        ''' Gets the referenced configuration name, or the active configuration
        ''' name of the document when there is no reference.
        ''' </summary>
        Public ReadOnly Property ReferencedConfigurationName As String
            Get
                Dim configurationName As String = String.Empty
                ' With a reference, this is the configuration the parent assembly uses. Without
                ' one, it is whichever configuration is active in the document.
                If _reference IsNot Nothing Then
                    configurationName = _reference.ReferencedConfigurationName

                Else
                    configurationName = _document.ActiveConfigurationName
                End If
                Return configurationName
            End Get
        End Property

        ''' <summary>
        ''' Gets the referenced document
        ''' </summary>
        Public ReadOnly Property Document As IDocument
            Get
                Return _document
            End Get
        End Property

        ''' <summary>
        ''' Gets the type of document
        ''' </summary>
        Public ReadOnly Property DocumentType As SolbeLia.Interfaces.Cad.DocumentType
            Get
                Return _document.Type
            End Get
        End Property

        Private _configurationNames As New List(Of String)

        ''' <summary>
        ''' Gets configuration names in the document.
        ''' </summary>
        Public ReadOnly Property ConfigurationNames As List(Of String)
            Get
                Return _configurationNames
            End Get
        End Property

        ''' <summary>
        ''' Gets/Sets parameter value.
        ''' </summary>
        ''' <param name="parameterPath">the parameter path</param>
        ''' <param name="configurationName">configuration name</param>
        Default Public Property ParameterValue(parameterPath As String, configurationName As String) As String
            Get
                ' Custom properties are addressed by suffixing the path, so "Material" is looked
                ' up as "Material@CustomProperties".
                Dim parameter As IParameter = _document.Parameter(parameterPath & "@CustomProperties", configurationName)
                ' A missing property reads as an empty string, so callers cannot tell a missing
                ' property from a blank one.
                If parameter Is Nothing Then Return String.Empty
                Return CStr(parameter.Value)
            End Get
            Set(value As String)
                Dim parameter As IParameter = _document.Parameter(parameterPath & "@CustomProperties", configurationName)
                ' Setting a property that does not exist does nothing. The property is not
                ' created.
                If parameter Is Nothing Then Exit Property
                parameter.Value = value
            End Set
        End Property

        ''' <summary>
        ''' Gets a boolean indicating whether this component is suppressed (currently cannot).
        ''' </summary>
        Public ReadOnly Property IsSuppressed As Boolean
            Get
                ' Without a reference, the component is never reported as suppressed or virtual.
                Return _reference IsNot Nothing AndAlso _reference.IsSuppressed
            End Get
        End Property

        ''' <summary>
        ''' Gets a boolean indicating whether this is a virtual component.
        ''' </summary>
        Public ReadOnly Property IsVirtual As Boolean
            Get
                Return _reference IsNot Nothing AndAlso _reference.IsVirtual
            End Get
        End Property

        Private _instanceCount As Integer

        Public Property InstanceCount As Integer
            Get
                Return _instanceCount
            End Get
            Set(value As Integer)
                _instanceCount = value
            End Set
        End Property

    End Class

End Namespace
