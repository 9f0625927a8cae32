' Supplies SolidWorks-specific user interfaces to the SolbeLia WPF factory. Task pane and model
' view requests get add-in implementations bound to the stored SolidWorks instance, while every
' other type is passed to the base factory. The constructor rejects a null parent or SolidWorks
' object.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst
Imports SolbeLia.GarneRia.Common
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf

<CLSCompliant(False)>
Friend Class UserInterfaceFactory
    Inherits SolbeLia.Wpf.UserInterfaceFactory

    Private _parent As Object
    Private _solidWorks As SldWorks


    Public Sub New(parent As Object, solidWorks As SldWorks)
        If parent Is Nothing Then
            Throw New ArgumentNullException(paramName:="parent")
        End If
        If solidWorks Is Nothing Then
            Throw New ArgumentNullException(paramName:="solidWorks")
        End If

        _solidWorks = solidWorks
        _parent = parent
    End Sub
    Public ReadOnly Property Parent As Object
        Get
            Return _parent
        End Get
    End Property
    Public ReadOnly Property SolidWorks As SldWorks
        Get
            Return _solidWorks
        End Get
    End Property
    Protected Overrides Function DoCreateUserInterface(userInterfaceType As UserInterfaceType, ByVal parameters As Object()) As SolbeLia.Interfaces.Application.IUserInterface
        Select Case userInterfaceType
            Case SolbeLia.Interfaces.Application.UserInterfaceType.TaskPane
                ' Task panes from this factory always take the path where SolidWorks creates the
                ' host control from its GUID, never the window-handle path.
                Dim createUsingNativeDotNet = False
                Return New TaskPaneUserInterface(Me.Parent, _solidWorks, createUsingNativeDotNet)
            Case SolbeLia.Interfaces.Application.UserInterfaceType.ModelView
                Return New ModelViewUserInterface(_solidWorks)
            Case Else
                ' Only the base factory receives parameters, and the two SolidWorks cases ignore
                ' them.
                Return MyBase.DoCreateUserInterface(userInterfaceType, parameters)
        End Select
    End Function
End Class
