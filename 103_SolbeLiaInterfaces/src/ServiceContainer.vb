''' <summary>
''' Maps a service type to one registered instance and hands it back by type. AddService checks its
''' arguments and rejects a second registration for the same type. For interface or class keys it
''' also confirms that the instance's runtime type fits before storing it. GetService and Contains
''' only look up the dictionary, and GetService returns Nothing for unregistered types. Nothing in
''' this class removes or replaces an entry, so the first instance registered for a type stays.
''' </summary>
Public Class ServiceContainer
    Implements IServiceContainer

    ''' <summary>
    ''' This container only contains per-instance objects.
    ''' </summary>
    Private _services As New Dictionary(Of Type, Object)()

    ''' <summary>
    ''' Gives subclasses the live dictionary, whose writes skip the checks in AddService.
    ''' </summary>
    Protected ReadOnly Property Services() As Dictionary(Of Type, Object)
        Get
            Return _services
        End Get
    End Property

    Public Sub AddService(ByVal serviceType As Type, ByVal instance As Object) Implements IServiceContainer.AddService
        If serviceType Is Nothing Then
            Throw New ArgumentNullException("serviceType")
        End If
        If instance Is Nothing Then
            Throw New ArgumentNullException("instance")
        End If

        If _services.ContainsKey(serviceType) Then
            Throw New ArgumentException("An element with the same key already exists")
        End If

        ' GetInterfaces lists every interface of the runtime type, inherited ones included, and
        ' each is compared by exact type equality.
        If serviceType.IsInterface Then
            Dim implementsService As Boolean = Me.CheckInterfaces(serviceType, instance)
            If Not implementsService Then
                Throw New InvalidOperationException(String.Format("The class {0} does not implement interface {1}", instance.GetType(), serviceType))
            End If
        ElseIf serviceType.IsClass Then
            Dim inheritsService As Boolean = Me.CheckInheritance(serviceType, instance)
            If Not inheritsService Then
                Throw New InvalidOperationException(String.Format("The class {0} does not inherit from {1}", instance.GetType(), serviceType))
            End If
        End If

        _services.Add(serviceType, instance)
    End Sub

    Public Function Contains(ByVal serviceType As Type) As Boolean Implements IServiceContainer.Contains
        Return _services.ContainsKey(serviceType)
    End Function

    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceContainer.GetService
        If _services.ContainsKey(serviceType) Then
            Return _services(serviceType)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Keys and Values return new lists, so changing them does not alter the container.
    ''' </summary>
    Public ReadOnly Property Keys() As IList(Of Type) Implements IServiceContainer.Keys
        Get
            Return _services.Keys.ToList()
        End Get
    End Property

    Public ReadOnly Property Values() As IList(Of Object) Implements IServiceContainer.Values
        Get
            Return _services.Values.ToList()
        End Get
    End Property

    Private Function CheckInterfaces(ByVal serviceType As Type, ByVal instance As Object) As Boolean
        Dim instancetypeInterfaces As Type() = instance.GetType().GetInterfaces()
        For Each [interface] As Type In instancetypeInterfaces
            If [interface].Equals(serviceType) Then
                Return True
            End If
        Next
        Return False
    End Function

    Private Function CheckInheritance(ByVal serviceType As Type, ByVal instance As Object) As Boolean
        Dim instanceType As Type = instance.GetType()
        If instanceType.IsSubclassOf(serviceType) Or instanceType.Equals(serviceType) Then
            Return True
        End If

        Return False
    End Function
End Class
