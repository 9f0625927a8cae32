' Pairs a grid column with a variable proxy for one cell and builds that cell's editor from the
' variable's type and the grid's mode. On disposal it runs a removal callback supplied by whoever
' created it.
Imports SolbeLia.ObveVik

Public Class ItemGridCellContent
	Implements IDisposable

#Region " Fields "

	Private _remove As Action
	Private _column As VariableColumnPresenter
	Private _variable As VariableProxy
	Private disposedValue As Boolean

#End Region

#Region " Constructors "

	Friend Sub New(column As VariableColumnPresenter, variable As VariableProxy, remove As Action)
		Me._column = column
		Me._variable = variable
		Me._remove = remove
	End Sub

#End Region

#Region " Properties "

	Public ReadOnly Property Column As VariableColumnPresenter
		Get
			Return _column
		End Get
	End Property

	Public ReadOnly Property Variable As VariableProxy
		Get
			Return _variable
		End Get
	End Property

#End Region

#Region " Methods "

	''' <summary>
	''' Needs Column and Variable to be set, so call it only before Dispose clears them.
	''' </summary>
	Public Function CreateEditorPresenter() As InputPresenterBase
		Return _variable.VariableType.CreateEditorPresenter(_column.Grid.Mode)
	End Function

	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not (Me.disposedValue) Then
			If disposing Then
				' The callback runs at most once, on the first Dispose(True); Dispose(False) only
				' marks the object as disposed.
				If (_remove IsNot Nothing) Then
					_remove()
				End If
				Me._remove = Nothing
				Me._column = Nothing
				Me._variable = Nothing
			End If
		End If
		Me.disposedValue = True
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		Me.Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region

End Class
