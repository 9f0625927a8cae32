Imports System.Windows
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents an Excel range attached to the <see cref="FrameworkElement"/> as attached property trough markup extension that yields string data.
''' </summary>
Public Class StringRange
  Inherits Range

  ''' <summary>
  ''' Identifies the <see cref="StringRange.Value"/> dependency property.
  ''' </summary>
  ''' <value>The identifier for the <see cref="StringRange.Value"/> dependency property.</value>
  Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(String), GetType(StringRange), New FrameworkPropertyMetadata(String.Empty))

  ''' <summary>
  ''' Creates instance of the class and initializes it.
  ''' </summary>
  ''' <param name="targetObject">An instance of the <see cref="FrameworkElement"/> attached to.</param>
  ''' <param name="rangeName">A string specifying Excel named range.</param>
  ''' <param name="indirect">If <c>false</c> Excel formula reference (e.g. "R1C1" or "A1") to the cell. Otherwise, the name of name using native Excel mechanism.</param>
  Friend Sub New(ByVal targetObject As FrameworkElement, ByVal rangeName As String, ByVal indirect As Boolean)
    MyBase.New(targetObject, rangeName, indirect, False)
    ' The cell is read at once only when the element's data context is a workbook presenter.
    ' Otherwise Value keeps its empty default until UpdateValue is called later.
    Dim presenter As IWorkbookPresenter = TryCast(targetObject.DataContext, IWorkbookPresenter)
    If presenter IsNot Nothing Then UpdateValue()
  End Sub

  ''' <summary>
  ''' Gets or sets value from associated Excel cell.
  ''' </summary>
  ''' <value>Underlying cell value.</value>
  Public Property Value As String
    Get
      Return GetValue(Of String)(ValueProperty)
    End Get
    Set(ByVal value As String)
      SetValue(ValueProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' Defines actions to be taken when a property changes.
  ''' </summary>
  ''' <param name="e">An instance of the <see cref="DependencyPropertyChangedEventArgs"/> to track property value changes.</param>
  Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
    MyBase.OnPropertyChanged(e)
    ' Only a change of Value is pushed to the cell. Every other property change goes only to the
    ' base class.
    If e.Property Is ValueProperty Then
      Dim singleCellRange As ISingleCellRange = TryCast(TargetRange, ISingleCellRange)
      ' Only a single-cell range is written. While UpdatingValueByMyself is set, the new text
      ' stays in Value and is not sent to the cell.
      If singleCellRange IsNot Nothing AndAlso Not UpdatingValueByMyself Then
        Try
          singleCellRange.Value = Value
          ' OnValueChanged is raised only after the cell accepted the write.
          OnValueChanged(EventArgs.Empty)
        Catch ex As ConnectionLostException
          Dim translationProvider As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
          Dim messageText As New Text.StringBuilder
          messageText.AppendLine(String.Format(translationProvider.Translate("Modes.AutomateMode.Messages.FailedToWriteValue"), GetType(String).Name, singleCellRange.Address, ex.Message))
          messageText.AppendLine(translationProvider.Translate("Modes.AutomateMode.Messages.ExcelConnectionLost"))
          Dim focusable As New Focusable(TargetObject)
          ServiceContainer.GetService(Of IMessageService).ReportMessage(Severity.Warning, messageText.ToString(), Me.GetType().Name, focusable)
        Catch ex As Exception
          ServiceContainer.GetService(Of IMessageService).ReportMessage(ex)
        End Try
      End If
    End If
  End Sub

  ''' <inheritdoc/>
  Protected Overrides Sub UpdateValue()
    Dim singleCellRange As ISingleCellRange = TryCast(TargetRange, ISingleCellRange)
    If singleCellRange Is Nothing Then
      ' When the range is not a single cell, the range name itself is shown as the text.
      Value = RangeName
    Else
      Try
        ' An empty cell maps to String.Empty. The event is raised only when the text actually
        ' changes.
        If singleCellRange.Value Is Nothing Then
          If Value <> String.Empty Then
            Value = String.Empty
            OnValueChanged(EventArgs.Empty)
          End If
        Else
          ' CStr follows the Visual Basic conversion rules, so a numeric or Boolean cell is
          ' shown in its text form.
          Dim cellValue As String = CStr(singleCellRange.Value)
          ' This comparison keeps an unchanged cell from setting Value again and raising
          ' OnValueChanged.
          If Me.Value <> cellValue Then
            Me.Value = cellValue
            OnValueChanged(EventArgs.Empty)
          End If
        End If
      Catch ex As ConnectionLostException
        Dim translationProvider As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
        Dim messageText As New Text.StringBuilder
        messageText.AppendLine(String.Format(translationProvider.Translate("Modes.AutomateMode.Messages.FailedToReadValue"), GetType(String).Name, singleCellRange.Address, ex.Message))
        messageText.AppendLine(translationProvider.Translate("Modes.AutomateMode.Messages.ExcelConnectionLost"))
        Dim focusable As New Focusable(TargetObject)
        ServiceContainer.GetService(Of IMessageService).ReportMessage(Severity.Warning, messageText.ToString(), Me.GetType().Name, focusable)
      Catch ex As Exception
        ServiceContainer.GetService(Of IMessageService).ReportMessage(ex)
      End Try
    End If
  End Sub
End Class
