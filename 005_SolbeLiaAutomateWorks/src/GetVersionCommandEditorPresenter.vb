Imports SolbeLia.Interfaces


''' <summary>
''' Cad get version command editor
''' </summary>
Public Class GetVersionCommandEditorPresenter
    Inherits TypedCommandEditorPresenter(Of Interfaces.Cad.GetVersionCommand)

#Region "Private Members"

    ''' <summary>
    ''' Held only in this editor. This class has no UpdateCommand or Activate override that copies
    ''' it to or from the command.
    ''' </summary>
    Private _version As String

#End Region

#Region "Public Members"

    ''' <summary>
    ''' Gets or sets the version.
    ''' </summary>
    ''' <value>version</value>
    Public Property Version() As String
        Get
            Return _version
        End Get
        Set(ByVal value As String)
            _version = value
            ' Raised on every set, even when the value is unchanged.
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(Version)))
        End Set
    End Property
#End Region

#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the command editor model.
    ''' </summary>
    ''' <param name="commandPresenter">Owner command presenter.</param>
    Public Sub New(ByVal commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)

    End Sub

#End Region


End Class
