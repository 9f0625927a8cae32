''' <summary>
''' Groups activity types under one name, wrapping each in a ToolboxItem whose display name is
''' looked up through an ITranslationProvider from the Enterprise Library container; Activities
''' returns the items ordered by that name.
''' </summary>
Public Class ActivityGroup
    Private ReadOnly _name As String
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Private ReadOnly _activities As List(Of ToolboxItem)
    Friend Sub New(ByVal name As String)
        _activities = New List(Of ToolboxItem)()
        _name = name
    End Sub

    ''' <summary>
    ''' Each call adds a new item, so adding the same type twice lists it twice.
    ''' </summary>
    Public Sub AddActivity(ByVal t As Type)
        _activities.Add(New ToolboxItem(t))
    End Sub

    Public ReadOnly Property Activities() As IEnumerable(Of ToolboxItem)
        Get
            ' The order is rebuilt on every read; items with no translation have a Nothing
            ' DisplayName and sort first.
            Return _activities.[Select](Function(a) a).OrderBy(Function(a) a.DisplayName)
        End Get
    End Property
End Class

Public Class ToolboxItem
    Private ReadOnly _activityType As Type
    Public ReadOnly Property ActivityType() As Type
        Get
            Return _activityType
        End Get
    End Property

    Private ReadOnly _displayName As String
    Public ReadOnly Property DisplayName() As String
        Get
            Return _displayName
        End Get
    End Property

    Public Sub New(ByVal activityType As Type)
        ' Set before the Try, so ActivityType survives any lookup failure.
        _activityType = activityType
        Try
            Dim translationProvider = Microsoft.Practices.EnterpriseLibrary.Common.Configuration.EnterpriseLibraryContainer.Current.GetInstance(Of SolbeLia.Interfaces.Application.ITranslationProvider)()
            If translationProvider IsNot Nothing Then
                ' For a type named Foo the key is "WorkflowActivities.Foo.DisplayName".
                Dim translatedDiaplay = translationProvider.Translate(String.Format("WorkflowActivities.{0}.DisplayName", activityType.Name))
                If Not String.IsNullOrEmpty(translatedDiaplay) Then
                    _displayName = translatedDiaplay
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
