' Presents one variable-assignment section for display. It keeps the section it was built with and
' reads it on every property get, so edits to the section show on the next read.
Imports SolbeLia.ObveVik.ExpressionEvaluatorApi
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class AssignmentPresenter
  Inherits PresenterBase

  Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, definition As ObveVik.AssignVariableValueSection)
    MyBase.New(serviceContainer)
    _definition = definition
  End Sub

  Private _definition As ObveVik.AssignVariableValueSection
  Public ReadOnly Property Definition As ObveVik.AssignVariableValueSection
    Get
      Return _definition
    End Get
  End Property

  Public ReadOnly Property VariableName As String
    Get
      ' With no target variable the name is empty rather than Nothing.
      If _definition.Variable Is Nothing Then
        Return String.Empty
      Else
        Return _definition.Variable.Name
      End If
    End Get
  End Property

  Public ReadOnly Property Content As String
    Get
      ' A lookup table wins over a source variable, which in turn wins over the expression text.
      If _definition.LookupTable Is Nothing Then
        If _definition.SourceVariable Is Nothing Then
          Return _definition.Expression
        Else
          Return _definition.SourceVariable.Name
        End If
      Else
        Return "(Lookup)"
      End If
    End Get
  End Property
End Class
