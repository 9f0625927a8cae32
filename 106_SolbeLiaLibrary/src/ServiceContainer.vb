' Keeps one service instance for each Type in a dictionary and answers IServiceProvider lookups
' from it. AddService rejects Nothing arguments and duplicate types. It also rejects an instance
' that does not implement an interface service type, or that is not the class or a subclass of a
' class service type. GetService asks the parent container first and falls back to its own
' dictionary only when there is no parent or the parent returns Nothing, so a parent's
' registration shadows a local one for the same type. The class also carries the IComponent
' members Site and Dispose.
Imports System.ComponentModel
Imports System.Collections.Generic

Public Class ServiceContainer
    Implements IServiceContainer
    Implements IComponent
    ''' <summary>
    ''' Keys are matched by exact Type, so a lookup by a base class or interface of a registered
    ''' Type does not find it.
    ''' </summary>
    Private _services As Dictionary(Of Type, Object) = Nothing
    Private _parent As IServiceContainer = Nothing

    Public Sub New()
        _services = New Dictionary(Of Type, Object)
    End Sub

    Public Sub AddService(ByVal serviceType As System.Type, ByVal instance As Object) Implements IServiceContainer.AddService
        If serviceType Is Nothing Then Throw New ArgumentNullException("serviceType")
        If instance Is Nothing Then Throw New ArgumentNullException("instance")

#Region "The Type has already been registered"
        ' A duplicate type throws instead of replacing the instance, so call RemoveService first
        ' to swap an instance.
        If _services.ContainsKey(serviceType) = True Then
            Throw New ServiceAlreadyPresentException
        End If
#End Region

#Region "Checking the type of the instance according to the type of the service"
        ' A serviceType that is neither an interface nor a class, such as a structure, skips both
        ' checks and accepts any instance.
        If serviceType.IsInterface = True Then 'instance should implement serviceType
            If CheckInterfaces(serviceType, instance) = False Then Throw New InvalidCastException
        ElseIf serviceType.IsClass = True Then 'instance should be a serviceType or should derive from serviceType
            If CheckInheritance(serviceType, instance) = False Then Throw New InvalidCastException
        End If
#End Region

        _services.Add(serviceType, instance)
    End Sub

    Private Function CheckInterfaces(ByVal serviceType As System.Type, ByVal instance As Object) As Boolean
        ' GetInterfaces also lists inherited interfaces, so an instance whose base class
        ' implements serviceType still matches.
        Dim instanceInterfaces() As System.Type = instance.GetType.GetInterfaces
        Dim instanceInterface As System.Type
        For Each instanceInterface In instanceInterfaces
            If instanceInterface.Equals(serviceType) Then Return True
        Next
        Return False
    End Function

    Private Function CheckInheritance(ByVal serviceType As System.Type, ByVal instance As Object) As Boolean
        Dim serviceInterfaces() As System.Type = serviceType.GetInterfaces
        ' Accepts the exact class or any subclass; for example, serviceType Stream with a
        ' MemoryStream instance passes through IsSubclassOf.
        If instance.GetType.IsSubclassOf(serviceType) = True Or instance.GetType.Equals(serviceType) = True Then Return True
        Return False
    End Function

    Public Property Parent() As IServiceContainer Implements IServiceContainer.Parent
        Get
            Return _parent
        End Get
        Set(ByVal value As IServiceContainer)
            _parent = value
        End Set
    End Property

    Public Sub RemoveService(ByVal type As System.Type) Implements IServiceContainer.RemoveService
        If type Is Nothing Then Throw New ArgumentNullException("type")
        ' Removing an unregistered type is silently ignored, and only this container's dictionary
        ' is changed, never the parent's.
        If _services.ContainsKey(type) = True Then _services.Remove(type)
    End Sub

    Private Function GetMyService(ByVal serviceType As Type) As Object
        ' A Nothing serviceType makes ContainsKey throw ArgumentNullException; an unknown type
        ' returns Nothing.
        If _services.ContainsKey(serviceType) = True Then
            Return _services.Item(serviceType)
        End If
        Return Nothing
    End Function

    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
        If _parent Is Nothing Then Return GetMyService(serviceType)
        ' If the parent is itself a ServiceContainer, it asks its own parent first, so the
        ' top-most container holding the type wins.
        Dim parentService As Object = _parent.GetService(serviceType)
        If parentService Is Nothing Then Return GetMyService(serviceType)
        Return parentService
    End Function

    Public Event Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Implements System.ComponentModel.IComponent.Disposed

    ''' <summary>
    ''' The site is only stored and returned here; nothing else in this class reads it.
    ''' </summary>
    Private _site As System.ComponentModel.ISite = Nothing
    Public Property Site() As System.ComponentModel.ISite Implements System.ComponentModel.IComponent.Site
        Get
            Return _site
        End Get
        Set(ByVal value As System.ComponentModel.ISite)
            _site = value
        End Set
    End Property

    ''' <summary>
    ''' Set to True by the first Dispose(Boolean) call, so a later call skips the disposing branch.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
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
