' Exposes a document context's name and type as read-only values for binding. Both are copied once
' at construction, so a later change to the context shows only after the owner creates a new
' presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
    ''' <summary>
    ''' Presenter for a IDocumentContext instance
    ''' </summary>
    ''' <seealso cref="IDocumentContext" />
    Public Class ContextPresenter
        Inherits PresenterBase
        ''' <summary>
        ''' Neither field has a setter, so no property-changed notification is ever raised for them.
        ''' </summary>
        Private _contextName As String
        Private _contextType As DocumentContextType

        Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, name As String, type As DocumentContextType)
            MyBase.New(serviceContainer)
            Me._contextName = name
            Me._contextType = type
        End Sub

        Public ReadOnly Property ContextName As String
            Get
                Return Me._contextName
            End Get
        End Property

        Public ReadOnly Property ContextType As DocumentContextType
            Get
                Return Me._contextType
            End Get
        End Property
    End Class
End Namespace
