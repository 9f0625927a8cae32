Imports System.Reflection
Imports SolbeLia.ObveVik.Activities.Api

''' <summary>
''' Finds the activities of the activity libraries for the workflow designer: the toolbox groups,
''' by each activity's ActivityGroup attribute, and the activities marked as custom activities.
''' </summary>
Public MustInherit Class ActivityFactoryBase

    Private Shared _instance As ActivityFactoryBase
    Private ReadOnly _activityGroups As List(Of ActivityGroup)
    Private ReadOnly _customActivities As New List(Of CustomActivityInfo)

    ''' <summary>
    ''' The factory that the application set up last.
    ''' </summary>
    Public Shared Property Instance As ActivityFactoryBase
        Get
            Return _instance
        End Get
        Protected Set(value As ActivityFactoryBase)
            _instance = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the public activity types of the given assemblies. The groups are ordered by name.
    ''' </summary>
    Protected Sub New(assemblies As IEnumerable(Of Assembly))
        Dim groups As New Dictionary(Of String, ActivityGroup)
        For Each activityType In assemblies.SelectMany(Function(a) a.GetExportedTypes())
            If activityType.IsAbstract OrElse Not GetType(System.Activities.Activity).IsAssignableFrom(activityType) Then Continue For

            Dim group = activityType.GetCustomAttribute(Of ActivityGroupAttribute)()
            If group IsNot Nothing Then
                If Not groups.ContainsKey(group.GroupName) Then groups.Add(group.GroupName, New ActivityGroup(group.GroupName))
                groups(group.GroupName).AddActivity(activityType)
            End If

            Dim custom = activityType.GetCustomAttribute(Of CustomActivityAttribute)()
            If custom IsNot Nothing Then _customActivities.Add(New CustomActivityInfo(If(custom.Name, activityType.Name), activityType))
        Next
        _activityGroups = groups.Values.OrderBy(Function(g) g.Name).ToList()
    End Sub

    Public ReadOnly Property ActivityGroups As IEnumerable(Of ActivityGroup)
        Get
            Return _activityGroups
        End Get
    End Property

    Public ReadOnly Property CustomActivities As IEnumerable(Of CustomActivityInfo)
        Get
            Return _customActivities
        End Get
    End Property

End Class

''' <summary>
''' An activity marked with the CustomActivity attribute, by the name the attribute gives it or
''' else its type name.
''' </summary>
Public Class CustomActivityInfo

    Friend Sub New(name As String, activityType As Type)
        _name = name
        _activityType = activityType
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property ActivityType As Type
        Get
            Return _activityType
        End Get
    End Property

    Private ReadOnly _name As String
    Private ReadOnly _activityType As Type

End Class
