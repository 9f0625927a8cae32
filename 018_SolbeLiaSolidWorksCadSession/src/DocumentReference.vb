Imports Common = SolbeLia.SolidWorks.Common
Imports SldWorks = SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
    ''' <summary>
    ''' Wraps one assembly component. Each property reads the native component on every call, and no
    ''' value is cached.
    ''' </summary>
    Public Class DocumentReference
        Inherits Cad.DocumentReference

#Region "Fields"

        ' Backing member for the NativeComponent property.
        Private _nativeComponent As SldWorks.Component2

#End Region
#Region " Constructors "

        ''' <summary>
        ''' Creates a new member of the <see cref="DocumentReference" /> class.
        ''' </summary>
        ''' <param name="nativeComponent">SwComponent</param>
        ''' <remarks>
        ''' Only a member of the <see cref="CadSession" /> class should be using this
        ''' constructor.
        ''' </remarks>
        Friend Sub New(ByVal nativeComponent As SldWorks.Component2)
            ' The component must not be Nothing, because every property uses it without a check.
            _nativeComponent = nativeComponent
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Gets whether the component should be excluded from the BOM.
        ''' </summary>
        ''' <value>
        ''' <see cref="Boolean" /><para /> True if the component should be excluded
        ''' from the BOM; false otherwise. 
        ''' </value>
        ''' <remarks />
        Public Overrides ReadOnly Property ExcludeFromBom As Boolean
            Get
                ' The value is passed straight through, so a change made in the CAD session shows
                ' up on the next read.
                Return _nativeComponent.ExcludeFromBOM
            End Get
        End Property

        ''' <summary>
        ''' Gets whether the component is suppressed.
        ''' </summary>
        ''' <value>
        ''' <see cref="Boolean" /><para /> True if the component is suppressed; false otherwise.
        ''' </value>
        ''' <remarks />
        Public Overrides ReadOnly Property IsSuppressed As Boolean
            Get
                ' Only a suppression state of 0 counts as suppressed. Every other returned state
                ' reports False.
                Return _nativeComponent.GetSuppression() = 0
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the document referenced by the component.
        ''' </summary>
        ''' <value>
        ''' String<br /> Identifies the document referenced by the component.
        ''' </value>
        ''' <remarks />
        Public Overrides ReadOnly Property Name As String
            Get
                Return _nativeComponent.Name2
            End Get
        End Property

        ''' <summary>
        ''' Gets the name of the configuration being referenced.
        ''' </summary>
        ''' <value>
        ''' String<br /> Identifies the configuration being referenced by this instance.
        ''' </value>
        ''' <remarks>
        ''' This value may be the Active configuration, explicitly named configuration,
        ''' or a virtual configuration created by the SolidWorks Toolbox.
        ''' </remarks>
        Public Overrides ReadOnly Property ReferencedConfigurationName As String
            Get
                ' The name is returned exactly as the component reports it. It is not checked
                ' against the configurations of the referenced document.
                Return _nativeComponent.ReferencedConfiguration
            End Get
        End Property

        ''' <summary>
        ''' Gets the file path to the document referenced by the component.
        ''' </summary>
        ''' <value>
        ''' String<br /> Identifies the path to the document referenced by the component.
        ''' </value>
        ''' <remarks />
        Public Overrides ReadOnly Property ReferencedDocumentPath As String
            Get
                Return _nativeComponent.GetPathName
            End Get
        End Property

        ''' <summary>
        ''' Gets whether the component is a Virtual Component.
        ''' </summary>
        ''' <value>
        ''' <see cref="Boolean" /><para /> True if the component is a Virtual Component; false otherwise.
        ''' </value>
        ''' <remarks />
        Public Overrides ReadOnly Property IsVirtual As Boolean
            Get
                Return _nativeComponent.IsVirtual
            End Get
        End Property

        ''' <summary>
        ''' Gets whether the component is Envelope component.
        ''' </summary>
        ''' <value>
        ''' <see cref="Boolean" /><para /> True if the component is Envelope component; false otherwise.
        ''' </value>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property IsEnvelope As Boolean
            Get
                Return _nativeComponent.IsEnvelope()
            End Get
        End Property

        ''' <summary>
        ''' Gets the component reference of the component as a string.
        ''' </summary>
        ''' <value>
        ''' <see cref="String" /><para /> Contains the component reference.
        ''' </value>
        ''' <remarks></remarks>
        Public Overrides ReadOnly Property ComponentReference As String
            Get
                Return _nativeComponent.ComponentReference
            End Get
        End Property

#End Region

#Region "Methods"

        'Clears any remaining references and calls the parent class 
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' The base class is disposed first and the native reference is released afterwards.
            ' Any property read after Dispose fails because the field has been cleared.
            MyBase.Dispose(disposing)
            _nativeComponent = Nothing
        End Sub

#End Region

    End Class
End Namespace
