' Table view for configurations that owns one task-pane configuration grid, exposes it for binding
' and disposes it along with itself.
Option Explicit On

Imports Microsoft.Practices.Unity
Imports SolbeLia.Interfaces.Application.LoggingService
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
    Public Class ConfigurationTableViewPresenter
        Inherits TableViewPresenter

#Region "Constructors"

        Public Sub New(ByVal parent As DocumentManagerModePresenter)
            MyBase.New(parent)

            ' Created with no component, so the grid's UpdateItems leaves it without rows.
            _configurationGridPresenter = New TaskPaneConfigurationGridPresenter(Me, Nothing)

        End Sub

#End Region

#Region "Properties"


        Private _configurationGridPresenter As TaskPaneConfigurationGridPresenter
        ''' <summary>
        ''' The setter casts to TaskPaneConfigurationGridPresenter, so any other grid type throws
        ''' InvalidCastException; it then raises a change notification for binding.
        ''' </summary>
        Public Property ConfigurationGridPresenter As TableViewGridPresenter
            Get
                Return _configurationGridPresenter
            End Get
            Set(value As TableViewGridPresenter)

                _configurationGridPresenter = DirectCast(value, TaskPaneConfigurationGridPresenter)
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ConfigurationGridPresenter"))

            End Set
        End Property

#End Region



#Region "Event Handlers"


#End Region

#Region "Disposables"

        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            ' Guarded because the setter can store Nothing.
            If _configurationGridPresenter IsNot Nothing Then
                _configurationGridPresenter.Dispose()
            End If
        End Sub

#End Region

#Region "Internal Functions"


#End Region



    End Class
End Namespace
