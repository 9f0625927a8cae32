Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities

''' <summary>
''' The activities the workflow designer of the Profile Editor offers: those of the ObveVik core.
''' </summary>
Public Class ActivityFactory
    Inherits ActivityFactoryBase

    Private Sub New(assemblies As IEnumerable(Of Reflection.Assembly))
        MyBase.New(assemblies)
    End Sub

    Public Shared Sub Initialize(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        Instance = New ActivityFactory({GetType(Profile).Assembly})
    End Sub

    ''' <summary>
    ''' The workflow a new activity starts with: an empty sequence.
    ''' </summary>
    Public Shared Function CreateDefaultImplementation(section As ActivitySection) As String
        Return <Activity x:Class="Implementation"
                   xmlns="http://schemas.microsoft.com/netfx/2009/xaml/activities"
                   xmlns:x="http://schemas.microsoft.com/winfx/2006/xaml">
                   <Sequence/>
               </Activity>.ToString()
    End Function

End Class
