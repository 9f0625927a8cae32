' Declares an empty part of the Application class, a cache subclass used as the global cache, and
' a feed type that carries a message and its source object. Both subclasses only pass through to
' their base classes, so their behaviour comes from Cache and FeedBase.
Option Strict On
Option Explicit On

Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Notifications
Imports SolbeLia.ObveVik.Profile

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.ObveVik.Activities
Imports SolbeLia.Library.Xml
Imports SolbeLia.Library.Rules
Imports SolbeLia.Library.References
Imports SolbeLia.Interfaces.References
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Licensing
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

Partial Public Class Application
    Inherits ApplicationBase

End Class


#Region "GLobal Cache"
'Cache source for the global cache
Friend Class GlobalCache
    Inherits Cache

    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Adds no logic; subscription handling and the returned disposable come from Cache.
    ''' </summary>
    Public Overrides Function Subscribe(observer As IObserver(Of CacheItemValueChangedFeed)) As IDisposable
        Return MyBase.Subscribe(observer)
    End Function
End Class
#End Region


Public Class PersistentMessageFeed
    Inherits SolbeLia.Library.FeedBase

    Public Sub New(ByVal message As String, ByVal source As Object)
        MyBase.New(message, source)

    End Sub

End Class

End Namespace
