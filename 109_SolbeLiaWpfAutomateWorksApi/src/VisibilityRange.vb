Imports System.Windows
Imports System.ComponentModel
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents an Excel range attached to the <see cref="FrameworkElement"/> as attached property trough markup extension that yields visibility data.
''' </summary>
Public Class VisibilityRange
  Inherits Range

  ''' <summary>
  ''' These are the cell values that map to each visibility. When one of them is Nothing, that
  ''' visibility is never chosen.
  ''' </summary>
  Private _visibleValue As Object
  Private _collapsedValue As Object
  Private _hiddenValue As Object

  ''' <summary>
  ''' Identifies the <see cref="VisibilityRange.Value"/> dependency property.
  ''' </summary>
  ''' <value>The identifier for the <see cref="VisibilityRange.Value"/> dependency property.</value>
  Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Visibility), GetType(VisibilityRange), New FrameworkPropertyMetadata(Visibility.Visible))

  ''' <summary>
  ''' Creates instance of the class and initializes it.
  ''' </summary>
  ''' <param name="targetObject">An instance of the <see cref="FrameworkElement"/> attached to.</param>
  ''' <param name="rangeName">A string specifying Excel named range.</param>
  ''' <param name="visibleValue">An instance representing visible value.</param>
  ''' <param name="collapsedValue">An instance representing collapsed value.</param>
  ''' <param name="hiddenValue">An instance representing hidden value.</param>
  ''' <param name="indirect">If <c>false</c> Excel formula reference (e.g. "R1C1" or "A1") to the cell. Otherwise, the name of name using native Excel mechanism.</param>
  Friend Sub New(ByVal targetObject As FrameworkElement, ByVal rangeName As String, ByVal visibleValue As Object, ByVal collapsedValue As Object, ByVal hiddenValue As Object, ByVal indirect As Boolean)
    MyBase.New(targetObject, rangeName, indirect, False)
    _visibleValue = visibleValue
    _collapsedValue = collapsedValue
    _hiddenValue = hiddenValue
    ' The cell is read at once only when the data context is a workbook presenter. Otherwise
    ' Value stays Visible until UpdateValue runs.
    Dim presenter As IWorkbookPresenter = TryCast(targetObject.DataContext, IWorkbookPresenter)
    If presenter IsNot Nothing Then UpdateValue()
  End Sub

  ''' <summary>
  ''' Gets the value used as visible.
  ''' </summary>
  ''' <value>Visible value.</value>
  Public ReadOnly Property VisibleValue As Object
    Get
      Return _visibleValue
    End Get
  End Property

  ''' <summary>
  ''' Gets the value used as collapsed.
  ''' </summary>
  ''' <value>Collapsed value.</value>
  Public ReadOnly Property CollapsedValue As Object
    Get
      Return _collapsedValue
    End Get
  End Property

  ''' <summary>
  ''' Gets the value used as hidden.
  ''' </summary>
  ''' <value>Hidden value.</value>
  Public ReadOnly Property HiddenValue As Object
    Get
      Return _hiddenValue
    End Get
  End Property

  ''' <summary>
  ''' Gets or sets the visibility yielded by the associated Excel cell.
  ''' </summary>
  Public Property Value As Visibility
    Get
      Return GetValue(Of Visibility)(ValueProperty)
    End Get
    Set(ByVal value As Visibility)
      SetValue(ValueProperty, value)
    End Set
  End Property

  ''' <inheritdoc/>
  Protected Overrides Sub UpdateValue()
    Dim singleCellRange As ISingleCellRange = TryCast(TargetRange, ISingleCellRange)
    ' This is nullable so that "no match" can be told apart from a match. An empty cell, an
    ' unmatched value or a failed read leaves Value as it was.
    Dim newVisibility As Visibility?
    If singleCellRange IsNot Nothing Then
      Try
        With singleCellRange
          Dim cellValue As Object = .Value
          If cellValue IsNot Nothing Then
            'If value is provided, check it against all values
            Dim valueType As Type = cellValue.GetType()
            ' The checks run in a fixed order: visible, then collapsed, then hidden. When two
            ' configured values convert to the same cell value, the earlier one wins.
            If _visibleValue IsNot Nothing AndAlso Equals(Convert.ChangeType(_visibleValue, valueType), .Value) Then
              newVisibility = Visibility.Visible
            End If
            If Not newVisibility.HasValue AndAlso _collapsedValue IsNot Nothing AndAlso Equals(Convert.ChangeType(_collapsedValue, valueType), .Value) Then
              newVisibility = Visibility.Collapsed
            End If
            If Not newVisibility.HasValue AndAlso _hiddenValue IsNot Nothing AndAlso Equals(Convert.ChangeType(_hiddenValue, valueType), .Value) Then
              newVisibility = Visibility.Hidden
            End If
          End If
        End With
      Catch ex As ConnectionLostException
        Dim translationProvider As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
        Dim messageText As New Text.StringBuilder
        messageText.AppendLine(String.Format(translationProvider.Translate("Modes.AutomateMode.Messages.FailedToWriteValue"), GetType(Visibility).Name, singleCellRange.Address, ex.Message))
        messageText.AppendLine(translationProvider.Translate("Modes.AutomateMode.Messages.ExcelConnectionLost"))
        Dim focusable As New Focusable(TargetObject)
        ServiceContainer.GetService(Of IMessageService).ReportMessage(Severity.Warning, messageText.ToString(), Me.GetType().Name, focusable)
      Catch ex As Exception
        ServiceContainer.GetService(Of IMessageService).ReportMessage(ex)
      End Try

      ' OnValueChanged is raised on every match, even when the visibility is the same as before.
      If newVisibility.HasValue Then
        Value = newVisibility.Value
        OnValueChanged(EventArgs.Empty)
      End If
    End If
  End Sub
End Class
