' Abstract presenter for recent files that holds two assignable delegates, one producing a string
' and one taking a string, and leaves opening a document, exposing serialized data and saving
' settings to subclasses. The base class never invokes either delegate itself.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application

    Public MustInherit Class RecentFilesPresenter
        Inherits PresenterBase

        Private _Serialize As Func(Of String)
        Private _NotifyDocumentOpened As Action(Of String)

        ''' <summary>
        ''' Protected, so only subclasses can create it; the service container goes straight to
        ''' PresenterBase.
        ''' </summary>
        Protected Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
            MyBase.New(serviceContainer)
        End Sub

        ''' <summary>
        ''' Both delegates have no default and read Nothing until assigned, so callers must check
        ''' them before invoking.
        ''' </summary>
        Public Property Serialize As Func(Of String)
            Get
                Return _Serialize
            End Get
            Set(value As Func(Of String))
                _Serialize = value
            End Set
        End Property

        ''' <summary>
        ''' The brackets only escape the identifier, so callers still use the plain name
        ''' NotifyDocumentOpened.
        ''' </summary>
        Public Property [NotifyDocumentOpened] As Action(Of String)
            Get
                Return _NotifyDocumentOpened
            End Get
            Set(value As Action(Of String))
                _NotifyDocumentOpened = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing in this class calls NotifyDocumentOpened, so an override that should announce an
        ''' opened path must invoke it.
        ''' </summary>
        Public MustOverride Sub OpenDocument(path As String)

        Public MustOverride ReadOnly Property SerializedData As String

        Public MustOverride Sub SaveSettings()

    End Class
End Namespace
