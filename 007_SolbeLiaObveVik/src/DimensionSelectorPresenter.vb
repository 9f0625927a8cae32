Imports System.ComponentModel

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A dimension of a dimension link, picked in the model while the selector is active.
    ''' </summary>
    Public Class DimensionSelectorPresenter
        Inherits SolbeLia.Library.PresenterBase

        Private ReadOnly _parent As DimensionLinkPresenter
        Private _isActive As Boolean

        Public Sub New(parent As DimensionLinkPresenter)
            MyBase.New(parent.ServiceContainer)
            _parent = parent
        End Sub

        Public Property IsActive As Boolean
            Get
                Return _isActive
            End Get
            Set(value As Boolean)
                If _isActive = value Then Return
                _isActive = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(IsActive)))
            End Set
        End Property

        Private ReadOnly Property SelectionManager As SolbeLia.Interfaces.Cad.ISelectionManager
            Get
                Return _parent.DocumentManagerModePresenter.Mode?.SelectionManager
            End Get
        End Property

        ''' <summary>
        ''' Selects the picked dimensions in the model again; False when the mode has no selection
        ''' manager.
        ''' </summary>
        Public Function TryReApplySelection() As Boolean
            Dim manager = SelectionManager
            If manager Is Nothing Then Return False
            manager.ReApplyAllSelections()
            Return True
        End Function

        Public Sub RemoveSelection()
            SelectionManager?.ClearSelections()
        End Sub

    End Class

End Namespace
