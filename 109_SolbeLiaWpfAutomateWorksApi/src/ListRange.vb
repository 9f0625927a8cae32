' Feeds a workbook list range into a read-only IEnumerable Value that a WPF element, often a
' Selector, can bind to. UpdateValue is called by Range on connect and on range changes. It does
' nothing unless the connected range is an IListRange. Otherwise it detaches the selector's
' selection bindings, stores the list and reattaches them.
Option Explicit On
Option Infer On
Option Strict On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks

Public Class ListRange
  Inherits Range

  ''' <summary>
  ''' transpose is passed on to the workbook lookup in Range.ConnectTo.
  ''' </summary>
  Friend Sub New(ByVal targetObject As FrameworkElement, ByVal rangeName As String, ByVal indirect As Boolean, ByVal transpose As Boolean)
    MyBase.New(targetObject, rangeName, indirect, transpose)
  End Sub

  Protected Overrides Sub UpdateValue()

    Dim listRange = TryCast(c, IListRange)
    If listRange IsNot Nothing Then

      Dim selectorObject = TryCast(TargetObject, Selector)
      Dim selectedIndexBinding As Binding = Nothing
      Dim selectedItemBinding As Binding = Nothing
      Dim selectedValueBinding As Binding = Nothing
      ' Selection bindings are taken off while the list is replaced, so that selection changes the
      ' Selector makes while its items change do not travel through those bindings to their
      ' sources.
      If selectorObject IsNot Nothing Then
        selectedIndexBinding = BindingOperations.GetBinding(selectorObject, Selector.SelectedIndexProperty)
        If selectedIndexBinding IsNot Nothing Then
          BindingOperations.ClearBinding(selectorObject, Selector.SelectedIndexProperty)
        End If
        selectedItemBinding = BindingOperations.GetBinding(selectorObject, Selector.SelectedItemProperty)
        If selectedItemBinding IsNot Nothing Then
          BindingOperations.ClearBinding(selectorObject, Selector.SelectedItemProperty)
        End If
        selectedValueBinding = BindingOperations.GetBinding(selectorObject, Selector.SelectedValueProperty)
        If selectedValueBinding IsNot Nothing Then
          BindingOperations.ClearBinding(selectorObject, Selector.SelectedValueProperty)
        End If
      End If
      Try
        ' Goes through Range.SetValue, which marshals the write to the dispatcher thread when it
        ' is called from another thread.
        SetValue(ValueProperty, listRange.Value)
      Catch ex As ConnectionLostException
        Dim translationProvider = ServiceContainer.GetService(Of ITranslationProvider)()
        Dim stringBuilder As New Text.StringBuilder
        stringBuilder.AppendLine(String.Format(translationProvider.Translate("Modes.AutomateMode.Messages.FailedToReadValue"), GetType(Array).Name, listRange.Address, ex.Message))
        stringBuilder.AppendLine(translationProvider.Translate("Modes.AutomateMode.Messages.ExcelConnectionLost"))
        Dim focusable As New Focusable(TargetObject)
        ServiceContainer.GetService(Of IMessageService)().ReportMessage(Severity.Error, stringBuilder.ToString, Me.GetType.Name, focusable)
      Catch ex As Exception
        ServiceContainer.GetService(Of IMessageService)().ReportMessage(ex)
      Finally
        ' Restoring in Finally puts the bindings back even when reading the list failed;
        ' SetBinding makes each binding push its source value to the selector again.
        If selectorObject IsNot Nothing Then
          If selectedIndexBinding IsNot Nothing Then
            BindingOperations.SetBinding(selectorObject, Selector.SelectedIndexProperty, selectedIndexBinding)
          End If
          If selectedItemBinding IsNot Nothing Then
            BindingOperations.SetBinding(selectorObject, Selector.SelectedItemProperty, selectedItemBinding)
          End If
          If selectedValueBinding IsNot Nothing Then
            BindingOperations.SetBinding(selectorObject, Selector.SelectedValueProperty, selectedValueBinding)
          End If
        End If
      End Try
      ' Raised after the bindings are restored, including after a reported failure, but not when
      ' the range is not a list range.
      OnValueChanged(EventArgs.Empty)
    End If
  End Sub


  Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(IEnumerable), GetType(ListRange), New FrameworkPropertyMetadata(Nothing))

  ''' <summary>
  ''' There is no setter, so the value changes only through UpdateValue.
  ''' </summary>
  Public ReadOnly Property Value As IEnumerable
    Get
      Return GetValue(Of IEnumerable)(ValueProperty)
    End Get
  End Property

End Class
