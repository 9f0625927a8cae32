' Binds a whole-number value to a workbook range. On a read it turns the cell's content into an
' Integer, and when the Value dependency property changes from outside it writes the number back
' into a single-cell range. Reads come through UpdateValue, which Range calls on connect and
' whenever the range reports a new value. Writes come through OnPropertyChanged, which skips
' writing while UpdatingValueByMyself is set, so a value just read is not sent straight back.
' Optional bounds become validation rules, and index ranges supply a ListIndexConverter for
' bindings.
Option Explicit On
Option Infer On
Option Strict On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks

Public Class IntegerRange
  Inherits Range

  Friend Sub New(ByVal targetObject As FrameworkElement, ByVal rangeName As String, ByVal minValue? As Integer, ByVal maxValue? As Integer, ByVal indirect As Boolean, ByVal isIndexRange As Boolean)
    MyBase.New(targetObject, rangeName, indirect, indirect)
    _minValue = minValue
    _maxValue = maxValue
    _isIndexRange = isIndexRange
    If isIndexRange Then
      ' Only index ranges get a converter; for the others Converter returns Nothing.
      _converter = New ListIndexConverter
    End If
    ' The base constructor already ran ConnectTo, which may have called UpdateValue before the
    ' fields of this class were assigned; this reads the value again now that they are set. With
    ' no workbook, c is Nothing and the value comes from parsing RangeName.
    If TypeOf targetObject.DataContext Is IWorkbookPresenter Then
      UpdateValue()
    End If
  End Sub

  Friend ReadOnly Property IsIndexRange As Boolean
    Get
      Return _isIndexRange
    End Get
  End Property
  Private _isIndexRange As Boolean

  Friend Overrides ReadOnly Property Converter As IValueConverter
    Get
      Return _converter
    End Get
  End Property
  Private _converter As IValueConverter

  Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
    MyBase.OnPropertyChanged(e)
    ' Reacts only to Value, and only when the range is a single cell; list ranges and unconnected
    ' instances keep the value locally.
    If e.Property Is ValueProperty Then
      Dim singleCellRange = TryCast(c, ISingleCellRange)
      If singleCellRange IsNot Nothing Then
        If Not UpdatingValueByMyself Then
          Try
            singleCellRange.Value = Value
            OnValueChanged(EventArgs.Empty)
          Catch ex As ConnectionLostException
            Dim translationProvider As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
            Dim stringBuilder As New Text.StringBuilder
            stringBuilder.AppendLine(String.Format(translationProvider.Translate("Modes.AutomateMode.Messages.FailedToWriteValue"), GetType(Integer).Name, singleCellRange.Address, ex.Message))
            stringBuilder.AppendLine(translationProvider.Translate("Modes.AutomateMode.Messages.ExcelConnectionLost"))
            Dim focusable As New Focusable(TargetObject)
            ServiceContainer.GetService(Of IMessageService)().ReportMessage(Severity.Error, stringBuilder.ToString, Me.GetType.Name, focusable)
          Catch ex As Exception
            ServiceContainer.GetService(Of IMessageService)().ReportMessage(ex)
          End Try
        End If
      End If
    End If
  End Sub

  Protected Overrides Sub UpdateValue()

    Dim singleCellRange = TryCast(c, ISingleCellRange)
    If singleCellRange Is Nothing Then

      Dim parsedValue As Integer
      ' A range that is not a single cell, or no range at all, treats RangeName as a literal
      ' number; text that does not parse, such as "A1", leaves parsedValue at 0.
      Integer.TryParse(RangeName, parsedValue)
      Me.Value = parsedValue

    Else
      ' A Nothing cell value reads as 0.
      If singleCellRange.Value Is Nothing Then
        Me.Value = 0
      Else
        Try
          If singleCellRange.Value.GetType Is GetType(Integer) Then
            Me.Value = CInt(singleCellRange.Value)

          ElseIf singleCellRange.Value.GetType Is GetType(Double) Then
            ' Rounds half away from zero, so 2.5 gives 3 and -2.5 gives -3. A Double outside the
            ' Integer range makes CInt throw, which the general catch reports, leaving Value
            ' unchanged.
            Me.Value = CInt(Math.Round(CDbl(singleCellRange.Value), 0, MidpointRounding.AwayFromZero))

          ElseIf IsNumeric(singleCellRange.Value.ToString) Then
            Dim parsedValue As Integer
            ' Text that IsNumeric accepts but Integer.TryParse does not, such as "3.7", ends up as
            ' 0.
            Integer.TryParse(singleCellRange.Value.ToString, parsedValue)
            Me.Value = parsedValue

          Else
            Me.Value = 0
          End If
        Catch ex As ConnectionLostException
          Dim translationProvider As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
          Dim stringBuilder As New Text.StringBuilder
          stringBuilder.AppendLine(String.Format(translationProvider.Translate("Modes.AutomateMode.Messages.FailedToReadValue"), GetType(Integer).Name, singleCellRange.Address, ex.Message))
          stringBuilder.AppendLine(translationProvider.Translate("Modes.AutomateMode.Messages.ExcelConnectionLost"))
          Dim focusable As New Focusable(TargetObject)
          ServiceContainer.GetService(Of IMessageService)().ReportMessage(Severity.Error, stringBuilder.ToString, Me.GetType.Name, focusable)
        Catch ex As Exception
          ServiceContainer.GetService(Of IMessageService)().ReportMessage(ex)
        End Try
      End If
    End If
    ' Raised on every path, including after a reported read failure.
    OnValueChanged(EventArgs.Empty)
  End Sub

  Friend Overrides ReadOnly Property ValidationRules As ValidationRule()
    Get
      Dim list As New List(Of ValidationRule)
      ' A missing bound is replaced by the Integer limit, so the array always holds exactly one
      ' minimum rule and one maximum rule.
      If _minValue.HasValue Then
        list.Add(New IntegerMinimumValueValidationRule(_minValue.Value))
      Else
        list.Add(New IntegerMinimumValueValidationRule(Integer.MinValue))
      End If
      If _maxValue.HasValue Then
        list.Add(New IntegerMaximumValueValidationRule(_maxValue.Value))
      Else
        list.Add(New IntegerMaximumValueValidationRule(Integer.MaxValue))
      End If
      Return list.ToArray
    End Get
  End Property
  Public ReadOnly Property MinValue As Integer?
    Get
      Return _minValue
    End Get
  End Property
  Private _minValue As Integer?

  Public ReadOnly Property MaxValue As Integer?
    Get
      Return _maxValue
    End Get
  End Property
  Private _maxValue As Integer?

  Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Integer), GetType(IntegerRange), New FrameworkPropertyMetadata(Nothing))

  Public Property Value As Integer
    Get
      Return GetValue(Of Integer)(ValueProperty)
    End Get
    Set(ByVal value As Integer)
      SetValue(ValueProperty, value)
    End Set
  End Property

End Class
