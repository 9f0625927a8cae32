' Binds a Double dependency property to one worksheet cell, or to a literal number when the range
' name does not resolve to a single cell. UpdateValue reads the cell into Value and turns empty or
' non-numeric content into 0. OnPropertyChanged writes user changes back unless the change came
' from that read. Optional minimum and maximum bounds are supplied to the binding as validation
' rules, together with a culture-aware converter between text and the number. Reads and writes
' both raise ValueChanged, and a lost connection is reported with the cell address and a focus
' target.
Imports System.Text
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Application

Public Class DoubleRange
  Inherits Range

  Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType([Double]), GetType(DoubleRange), New FrameworkPropertyMetadata(Nothing))

  Private ReadOnly _minValue As Double?

  Public ReadOnly Property MinValue As [Double]?
    Get
      Return _minValue
    End Get
  End Property

  Private ReadOnly _maxValue As Double?

  Public ReadOnly Property MaxValue As [Double]?
    Get
      Return _maxValue
    End Get
  End Property

  ''' <summary>
  ''' Both bounds may be Nothing; ValidationRules then falls back to the Double extremes.
  ''' </summary>
  Friend Sub New(targetObject As FrameworkElement, rangeName As String, minValue As [Double]?, maxValue As [Double]?, ByVal indirect As Boolean)
    MyBase.New(targetObject, rangeName, indirect, False)
    _minValue = minValue
    _maxValue = maxValue
    ' The initial read happens only when the data context is a workbook presenter.
    If TypeOf targetObject.DataContext Is IWorkbookPresenter Then
      UpdateValue()
    End If
  End Sub

  Public Property Value As [Double]
    Get
      Return GetValue(Of Double)(ValueProperty)
    End Get
    Set(value As Double)
      SetValue(ValueProperty, value)
    End Set
  End Property

  Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
    MyBase.OnPropertyChanged(e)
    If e.Property Is ValueProperty Then
      Dim singleCellRange As ISingleCellRange = TryCast(Range, ISingleCellRange)
      If singleCellRange IsNot Nothing AndAlso UpdatingValueByMyself = False Then
        Try
          ' The Double is written unchanged. No bound check happens here, so the limits act only
          ' through ValidationRules in the binding.
          singleCellRange.Value = Value
          OnValueChanged(EventArgs.Empty)
        Catch ex As ConnectionLostException
          Dim translator As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
          Dim text As New StringBuilder()
          text.AppendLine(String.Format(translator.Translate("Modes.AutomateMode.Messages.FailedToWriteValue"), GetType([Double]).Name, singleCellRange.Address, ex.Message))
          text.AppendLine(translator.Translate("Modes.AutomateMode.Messages.ExcelConnectionLost"))
          Dim focusTarget = New Focusable(TargetObject)
          ServiceContainer.GetService(Of IMessageService).ReportMessage(Severity.Error, text.ToString(), Me.[GetType]().Name, focusTarget)
        Catch ex As Exception
          ServiceContainer.GetService(Of IMessageService).ReportMessage(ex)
        End Try
      End If
    End If
  End Sub

  Protected Overrides Sub UpdateValue()
    Dim singleCellRange As ISingleCellRange = TryCast(Range, ISingleCellRange)
    If singleCellRange Is Nothing Then
      ' Without a single cell, the range name itself is parsed as a number: "2.5" gives 2.5, while
      ' text that fails to parse gives 0 because TryParse leaves its output at 0.
      Dim parsedValue As Double
      Double.TryParse(RangeName, parsedValue)
      Value = parsedValue
    Else
      Try
        If singleCellRange.Value Is Nothing Then
          Value = 0
        ElseIf singleCellRange.Value.[GetType]() Is GetType([Double]) Then
          Value = CType(singleCellRange.Value, Double)
        ElseIf IsNumeric(singleCellRange.Value.ToString()) = True Then
          Dim parsedValue As Double
          Double.TryParse(singleCellRange.Value.ToString(), parsedValue)
          Value = parsedValue
        Else
          ' Non-numeric content such as "n/a" reads as 0.
          Value = 0
        End If
      Catch ex As ConnectionLostException
        Dim translator As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
        Dim text As New StringBuilder()
        text.AppendLine(String.Format(translator.Translate("Modes.AutomateMode.Messages.FailedToReadValue"), GetType([Double]).Name, singleCellRange.Address, ex.Message))
        text.AppendLine(translator.Translate("Modes.AutomateMode.Messages.ExcelConnectionLost"))
        Dim focusTarget = New Focusable(TargetObject)
        ServiceContainer.GetService(Of IMessageService).ReportMessage(Severity.Error, text.ToString(), Me.[GetType]().Name, focusTarget)
      Catch ex As Exception
        ServiceContainer.GetService(Of IMessageService).ReportMessage(ex)
      End Try
    End If
    ' Raised on every path, including the literal-name branch and after reported errors.
    OnValueChanged(EventArgs.Empty)
  End Sub

  Friend Overrides ReadOnly Property ValidationRules As ValidationRule()
    Get
      ' Both rules are always present. A missing bound falls back to the Double extreme, which
      ' lets every finite value through on that side.
      Dim rules = New List(Of ValidationRule)()
      If _minValue.HasValue Then
        rules.Add(New DoubleMinimumValueValidationRule(_minValue.Value))
      Else
        rules.Add(New DoubleMinimumValueValidationRule([Double].MinValue))
      End If
      If _maxValue.HasValue Then
        rules.Add(New DoubleMaximumValueValidationRule(_maxValue.Value))
      Else
        rules.Add(New DoubleMaximumValueValidationRule([Double].MaxValue))
      End If
      Return rules.ToArray()
    End Get
  End Property

  Friend Overrides ReadOnly Property Converter As IValueConverter
    Get
      ' A new converter is built on each access, using the culture of the calling thread at that
      ' moment.
      Return New DoubleConverter(System.Threading.Thread.CurrentThread.CurrentCulture)
    End Get
  End Property
End Class
