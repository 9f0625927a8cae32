' Holds one service instance per registered type and resolves lookups through an optional parent
' container first, then locally. AddService rejects null arguments, duplicate types, and instances
' that neither implement nor derive from the requested type. RemoveService silently ignores
' unknown types. The class also implements IComponent, so it can be sited.
Imports System
Imports System.Collections.Generic

Public Class ServiceContainer
    Implements IServiceContainer, System.ComponentModel.IComponent
    ''' <summary>
    ''' Keyed by the requested service type, not by the instance's runtime type.
    ''' </summary>
    Private _services As Dictionary(Of Type, Object) = Nothing
    Private _parent As IServiceContainer = Nothing

    Public Sub New()
        _services = New Dictionary(Of Type, Object)
    End Sub

    Public Sub AddService(serviceType As Type, instance As Object) Implements IServiceContainer.AddService
        If serviceType Is Nothing Then
            Throw New ArgumentNullException("serviceType")
        End If

        If instance Is Nothing Then
            Throw New ArgumentNullException("instance")
        End If

        ' A second registration for the same type throws even if the instance differs, so call
        ' RemoveService first to replace an entry.
        If _services.ContainsKey(serviceType) Then
            Throw New ServiceAlreadyPresentException()
        End If

        ' Types that are neither interfaces nor classes, such as structures, skip both
        ' compatibility checks.
        If serviceType.IsInterface Then
            If (CheckInterfaces(serviceType, instance) = False) Then
                Throw New InvalidCastException()
            End If
        ElseIf serviceType.IsClass Then
            If (CheckInheritance(serviceType, instance) = False) Then
                Throw New InvalidCastException()
            End If
        End If

        _services.Add(serviceType, instance)
    End Sub

    Private Function CheckInterfaces(serviceType As Type, instance As Object) As Boolean
        ' GetInterfaces includes interfaces inherited from base types, so a MemoryStream passes
        ' for GetType(IDisposable).
        Dim interfaces() As Type = instance.GetType().GetInterfaces()
        For Each interfaceType As Type In interfaces
            If interfaceType.Equals(serviceType) Then
                Return True
            End If
        Next

        Return False
    End Function

    Private Function CheckInheritance(serviceType As Type, instance As Object) As Boolean
        Dim interfaces() As Type = serviceType.GetInterfaces()
        ' Accepts the exact class or any subclass. For GetType(Stream), a MemoryStream passes,
        ' while a String fails and AddService throws InvalidCastException.
        If (instance.GetType().IsSubclassOf(serviceType)) Or (instance.GetType().Equals(serviceType)) Then
            Return True
        End If

        Return False
    End Function

    Public Property Parent As IServiceContainer Implements IServiceContainer.Parent
        Get
            Return _parent
        End Get
        Set(value As IServiceContainer)
            _parent = value
        End Set
    End Property

    Public Sub RemoveService(type As Type) Implements IServiceContainer.RemoveService
        If type Is Nothing Then
            Throw New ArgumentNullException("type")
        End If

        ' Removing an unregistered type does nothing and raises no error.
        If _services.ContainsKey(type) Then
            _services.Remove(type)
        End If
    End Sub

    Private Function GetMyService(serviceType As Type) As Object
        If _services.ContainsKey(serviceType) Then
            Return _services(serviceType)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The parent is asked first, so a type registered both here and in the parent resolves to the
    ''' parent's instance. The local entry is used only when the parent returns Nothing, and Nothing
    ''' comes back when neither container has the type.
    ''' </summary>
    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        If _parent Is Nothing Then
            Return GetMyService(serviceType)
        End If

        Dim service As Object = _parent.GetService(serviceType)
        If service Is Nothing Then
            Return GetMyService(serviceType)
        End If

        Return service
    End Function

    Public Event Disposed As EventHandler Implements System.ComponentModel.IComponent.Disposed

    Public Property Site As System.ComponentModel.ISite = Nothing Implements System.ComponentModel.IComponent.Site

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
