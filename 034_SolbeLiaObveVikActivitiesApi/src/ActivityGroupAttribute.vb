''' <summary>
''' Attribute used to group sets of activities.
''' </summary>
<AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
Public NotInheritable Class ActivityGroupAttribute
    Inherits Attribute

    ''' <summary>
    ''' Stores the name as given, without any check, so null or empty names are accepted; GroupName
    ''' can replace it after construction.
    ''' </summary>
    Public Sub New(groupName As String)
        MyBase.New()
        _groupName = groupName
    End Sub

    Public Property GroupName As String
        Get
            Return _groupName
        End Get
        Set(value As String)
            _groupName = value
        End Set
    End Property


    Private _groupName As String
End Class
