' Binds a Boolean dependency property to one worksheet cell that holds two marker values of any
' type. Reading maps the cell content to True or False by comparing it with TrueValue and
' FalseValue. Writing stores the matching marker back into the cell. Reads happen in UpdateValue,
' which the constructor calls when the target's data context is a workbook presenter. Writes
' happen in OnPropertyChanged, which skips changes flagged by UpdatingValueByMyself so a value
' just read is not written straight back. Both directions raise ValueChanged, and a lost
' connection is reported as a translated error with a focus target.
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Application

Public Class BooleanRange
  Inherits Range

  Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType([Boolean]), GetType(BooleanRange), New FrameworkPropertyMetadata(False))

  Private ReadOnly _trueValue As Object

  Public ReadOnly Property TrueValue As Object
    Get
      Return _trueValue
    End Get
  End Property

  Private ReadOnly _falseValue As Object

  Public ReadOnly Property FalseValue As Object
    Get
      Return _falseValue
    End Get
  End Property

  Friend Sub New(targetObject As FrameworkElement, rangeName As String, trueValue As Object, falseValue As Object, ByVal indirect As Boolean)
    MyBase.New(targetObject, rangeName, indirect, False)
    _trueValue = trueValue
    _falseValue = falseValue
    ' The cell is read only when the data context is a workbook presenter. With any other data
    ' context, Value keeps its default of False.
    If TypeOf targetObject.DataContext Is IWorkbookPresenter Then
      UpdateValue()
    End If
  End Sub

  Public Property Value As [Boolean]
    Get
      Return GetValue(Of [Boolean])(ValueProperty)
    End Get
    Set(value As [Boolean])
      SetValue(ValueProperty, value)
    End Set
  End Property

  Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
    MyBase.OnPropertyChanged(e)
    If e.Property Is ValueProperty Then
      Dim singleCellRange As ISingleCellRange = TryCast(Range, ISingleCellRange)
      If singleCellRange IsNot Nothing AndAlso UpdatingValueByMyself = False Then
        Try
          ' True writes TrueValue and False writes FalseValue, so with markers "Yes" and "No" the
          ' cell receives the text "Yes" or "No" rather than a Boolean.
          If CBool(e.NewValue) = True Then
            singleCellRange.Value = _trueValue
          Else
            singleCellRange.Value = _falseValue
          End If
          OnValueChanged(EventArgs.Empty)
        Catch ex As ConnectionLostException
          Dim translator As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
          Dim text As New StringBuilder()
          ' The message names the Boolean type, the cell address and the exception text, followed
          ' by a translated line about the lost connection. The Focusable lets the message service
          ' point back at the bound element.
          text.AppendLine(String.Format(translator.Translate("Modes.AutomateMode.Messages.FailedToWriteValue"), GetType([Boolean]).Name, singleCellRange.Address, ex.Message))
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
    Dim singleCellRange = TryCast(Range, ISingleCellRange)
    Try
      If singleCellRange IsNot Nothing Then
        ' An empty cell reads as False.
        If singleCellRange.Value Is Nothing Then
          Value = False
        Else
          ' When TrueValue is Nothing, the cell's own type is used, so the conversion changes
          ' nothing and the comparison is plain equality.
          Dim valueType As Type = If(_trueValue, singleCellRange.Value).[GetType]()
          ' The value is converted to the type of TrueValue, so a TrueValue of Integer 1 matches a
          ' cell holding Double 1.0. A value matching neither leaves Value unchanged.
          Dim convertedTrueValue As Object = Convert.ChangeType(singleCellRange.Value, valueType)
          If Equals(_trueValue, convertedTrueValue) Then
            Value = True
          End If
          ' FalseValue is checked second, so if both markers equal the converted value, Value ends
          ' as False.
          If Equals(_falseValue, convertedTrueValue) Then
            Value = False
          End If
        End If
      End If
    Catch ex As ConnectionLostException
      Dim translator As ITranslationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
      Dim text As New StringBuilder()
      text.AppendLine(String.Format(translator.Translate("Modes.AutomateMode.Messages.FailedToReadValue"), GetType([Boolean]).Name, singleCellRange.Address, ex.Message))
      text.AppendLine(translator.Translate("Modes.AutomateMode.Messages.ExcelConnectionLost"))
      Dim focusTarget = New Focusable(TargetObject)
      ServiceContainer.GetService(Of IMessageService).ReportMessage(Severity.Error, text.ToString(), Me.[GetType]().Name, focusTarget)
    Catch ex As FormatException
      If PresenterHelper.IsInDesignMode(TargetObject) = False Then
        ServiceContainer.GetService(Of IMessageService).ReportMessage(ex)
      End If
    Catch ex As Exception
      If PresenterHelper.IsInDesignMode(TargetObject) = True Then
        Throw
      End If
      ServiceContainer.GetService(Of IMessageService).ReportMessage(ex)
    End Try
    ' ValueChanged is raised after every read, including reads that failed and were reported.
    OnValueChanged(EventArgs.Empty)
  End Sub
End Class
