Imports System.Windows
Imports SolbeLia.Cad
Imports SolbeLia.ObveVik.Controllers
Imports SolbeLia.ObveVik.Resources

''' <summary>
''' The members of the task-pane modes (NoneMode, TraditionalEditPropertiesMode): ModeFactory creates
''' them without an application, and their resources, controller and user interface are made for a
''' ResourceContainer. Id is the mode's full type name, the key the mode commands switch to.
''' </summary>
Partial Public Class Mode

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    Public ReadOnly Property Id As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    Public Overridable Shadows ReadOnly Property Name As String
        Get
            Return MyBase.Name
        End Get
    End Property

    Public Overridable Shadows ReadOnly Property Description As String
        Get
            Return MyBase.Description
        End Get
    End Property

    Public Overridable ReadOnly Property IsCancelled As Boolean
        Get
            Return MyBase.IsCanceled
        End Get
    End Property

    Public Overrides ReadOnly Property IsCanceled As Boolean
        Get
            Return Me.IsCancelled
        End Get
    End Property

    ''' <summary>
    ''' The resources every mode starts with: an empty error list under "Errors" and an empty
    ''' document collection under "Documents".
    ''' </summary>
    Public Overridable Overloads Function CreateResources(ByVal container As ResourceContainer) As ResourceDictionary
        Dim resources As New ResourceDictionary
        resources.Add("Errors", New ResourceErrorCollection)
        resources.Add("Documents", New DocumentCollection)
        Return resources
    End Function

    Public Overridable Function CreateController(ByVal container As ResourceContainer) As ResourceController
        Return New ResourceController(container, Me.Id)
    End Function

    Public Overridable Function CreateUserInterface(ByVal container As ResourceContainer) As UIElement
        Return Nothing
    End Function

    Public Overridable Function CreateSettingsUserInterface() As UIElement
        Return Nothing
    End Function

End Class
