' Wraps one CAD document, optionally narrowed to one of its features or tied to a document
' reference, and exposes its file data, configurations and custom property values for display and
' editing. Each constructor fills the fields first and then asks the ClassificationManager for the
' classifications that apply, passing the presenter itself, so the rules evaluate a fully built
' object. Custom property reads and writes go to the feature when one is present and otherwise to
' the document. A COM failure during a read marks the presenter as disconnected, and from then on
' every read returns Nothing without touching the CAD document.
Option Infer On
Option Strict On
Option Explicit On

Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik.Mockup

    Public Class ParameterPresenter
        Public Property Name As String
        Public Property Value As String
    End Class

    Public Class ComponentPresenter
        Private _classifications As IEnumerable(Of Classification)
        Private _reference As Interfaces.Cad.IDocumentReference
        Private _feature As Interfaces.Cad.IFeature
        Private _referencedConfiguration As String
        Private _document As Interfaces.Cad.IDocument
        ''' <summary>
        ''' The initializer list is replaced in every constructor by a list built from the
        ''' document's configuration keys, so later changes to the document's configurations are not
        ''' reflected here.
        ''' </summary>
        Private _configurationNames As List(Of String) = New List(Of String)
        ''' <summary>
        ''' Set only by the parameter getter after a COM failure; nothing in this class clears it.
        ''' </summary>
        Private _hasLostConnection As Boolean = False
        Private _instanceCount As Integer

        ''' <summary>
        ''' Builds a presenter for a whole document in a named configuration, with no reference or
        ''' feature, so IsSuppressed and IsVirtual are False and Id comes from the file name.
        ''' </summary>
        Friend Sub New(ByVal document As Interfaces.Cad.IDocument, ByVal referencedConfiguration As String, ByVal classifications As ClassificationManager)
            If document Is Nothing Then Throw New ArgumentNullException("document")
            _referencedConfiguration = referencedConfiguration
            _document = document
            _configurationNames = _document.Configurations.Keys.ToList
            _instanceCount = 1
            ' Must stay last: the manager evaluates rules against this instance, and those rules
            ' read members such as Document, which would still be Nothing if this ran earlier.
            _classifications = classifications.GetClassifications(Me)

        End Sub

        ''' <summary>
        ''' The configuration name is read from the reference, so reference must not be Nothing,
        ''' although only document is checked.
        ''' </summary>
        Friend Sub New(ByVal document As Interfaces.Cad.IDocument, ByVal reference As Interfaces.Cad.IDocumentReference, ByVal classifications As ClassificationManager)
            If document Is Nothing Then Throw New ArgumentNullException("document")
            _reference = reference
            _referencedConfiguration = reference.ReferencedConfigurationName
            _document = document
            _configurationNames = _document.Configurations.Keys.ToList
            _instanceCount = 1
            _classifications = classifications.GetClassifications(Me)
        End Sub

        ''' <summary>
        ''' With a feature, Id becomes the feature name and parameter access goes through the
        ''' feature; no referenced configuration is set, so ReferencedConfigurationName stays
        ''' Nothing.
        ''' </summary>
        Friend Sub New(ByVal document As Interfaces.Cad.IDocument, ByVal feature As Interfaces.Cad.IFeature, ByVal classifications As ClassificationManager)
            If document Is Nothing Then Throw New ArgumentNullException("document")
            _feature = feature
            _document = document
            _configurationNames = _document.Configurations.Keys.ToList
            _instanceCount = 1
            _classifications = classifications.GetClassifications(Me)
        End Sub

        Public ReadOnly Property Classifications As IEnumerable(Of Classification)
            Get
                Return _classifications
            End Get
        End Property

        ''' <summary>
        ''' Example: with no feature and FileName "Bracket.prt" the Id is "Bracket"; with a feature
        ''' it is the feature's name.
        ''' </summary>
        Public ReadOnly Property Id As String
            Get
                If _feature Is Nothing Then
                    Return System.IO.Path.GetFileNameWithoutExtension(_document.FileName)
                End If
                Return _feature.Name
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return _document.FileName
            End Get
        End Property

        Public ReadOnly Property FullPath As String
            Get
                Return _document.FullPath
            End Get
        End Property

        Public ReadOnly Property Reference As Interfaces.Cad.IDocumentReference
            Get
                Return _reference
            End Get
        End Property

        Public ReadOnly Property Feature As Interfaces.Cad.IFeature
            Get
                Return _feature
            End Get
        End Property

        Public ReadOnly Property ReferencedConfigurationName As String
            Get
                Return _referencedConfiguration
            End Get
        End Property

        Public ReadOnly Property Document As Interfaces.Cad.IDocument
            Get
                Return _document
            End Get
        End Property

        Public ReadOnly Property DocumentType() As Interfaces.Cad.DocumentType
            Get
                Return _document.Type
            End Get
        End Property

        ''' <summary>
        ''' Returns the stored list itself, so a caller that modifies it changes what every later
        ''' caller sees.
        ''' </summary>
        Public ReadOnly Property ConfigurationNames As List(Of String)
            Get
                Return _configurationNames
            End Get
        End Property

        Public ReadOnly Property HasLostConnection As Boolean
            Get
                Return _hasLostConnection
            End Get
        End Property

        Default Public Property ParameterValue(ByVal parameterPath As String, ByVal configurationName As String) As String
            Get
                If _hasLostConnection = True Then
                    Return Nothing
                End If
                ' String.Empty means the property was not found; Nothing means the connection was
                ' lost.
                Dim result As String = String.Empty
                Try
                    Dim parameter As Interfaces.Cad.IParameter
                    If _feature Is Nothing Then
                        parameter = _document.Parameter(parameterPath + "@CustomProperties", configurationName)
                    Else
                        parameter = _feature.Parameter(parameterPath + "@CustomProperties", configurationName)
                    End If
                    If parameter IsNot Nothing Then result = CType(parameter.Value, String)
                Catch ex As System.Runtime.InteropServices.COMException
                    System.Diagnostics.Trace.WriteLine("Lost connection to SolidWorks...")
                    ' From here on the check at the top of the getter returns Nothing at once,
                    ' avoiding further COM calls.
                    _hasLostConnection = True
                    result = Nothing
                End Try

                Return result
            End Get
            Set(ByVal value As String)
                Dim parameter As Interfaces.Cad.IParameter
                If _feature Is Nothing Then
                    parameter = _document.Parameter(parameterPath + "@CustomProperties", configurationName)
                Else
                    parameter = _feature.Parameter(parameterPath + "@CustomProperties", configurationName)
                End If
                If parameter Is Nothing Then Return
                parameter.Value = value
            End Set
        End Property

        ''' <summary>
        ''' False whenever there is no reference, as for document- and feature-based presenters.
        ''' </summary>
        Public ReadOnly Property IsSuppressed As Boolean
            Get
                Return (_reference IsNot Nothing AndAlso _reference.IsSuppressed = True)
            End Get
        End Property

        Public ReadOnly Property IsVirtual As Boolean
            Get
                Return (_reference IsNot Nothing AndAlso _reference.IsVirtual = True)
            End Get
        End Property

        ''' <summary>
        ''' Starts at 1 in every constructor and changes only through this setter.
        ''' </summary>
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
