Imports System.Activities
Imports System.Activities.Expressions
Imports System.Activities.Presentation
Imports System.Activities.Presentation.Model
Imports System.ComponentModel
Imports System.Reflection
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Reads and writes the literal that an InArgument property of an activity holds. The pick lists
''' of the designers keep their choice there, so the workflow stores the chosen name or value.
''' </summary>
Friend Module LiteralArguments

    ''' <summary>
    ''' Nothing when the argument is unset or holds an expression other than a literal.
    ''' </summary>
    Friend Function GetLiteral(valueProperty As ModelProperty) As Object
        Dim argument = TryCast(valueProperty.ComputedValue, System.Activities.Argument)
        If argument Is Nothing OrElse argument.Expression Is Nothing Then Return Nothing

        Dim expressionType = argument.Expression.GetType()
        If Not expressionType.IsGenericType OrElse expressionType.GetGenericTypeDefinition() IsNot GetType(Literal(Of )) Then Return Nothing
        Return expressionType.GetProperty("Value").GetValue(argument.Expression)
    End Function

    Friend Sub SetLiteral(valueProperty As ModelProperty, value As Object)
        Dim valueType = valueProperty.PropertyType.GetGenericArguments()(0)
        Dim argument = System.Activities.Argument.Create(valueType, ArgumentDirection.In)
        If value IsNot Nothing Then
            argument.Expression = DirectCast(Activator.CreateInstance(GetType(Literal(Of )).MakeGenericType(valueType),
                                                                      New Object() {System.Convert.ChangeType(value, valueType)}), ActivityWithResult)
        End If
        valueProperty.SetValue(argument)
    End Sub

End Module

''' <summary>
''' A pick list of methods for one activity argument, which holds the chosen method's name.
''' </summary>
Public Class SelectedMethodProperty
    Implements INotifyPropertyChanged

    Private ReadOnly _userMadeChanges As Action
    Private ReadOnly _getValues As Func(Of IEnumerable(Of MethodInfo))
    Private _items As List(Of MethodInfo)
    Private _selectedMethod As MethodInfo

    Public Sub New(userMadeChanges As Action, getValues As Func(Of IEnumerable(Of MethodInfo)))
        _userMadeChanges = userMadeChanges
        _getValues = getValues
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property SelectedMethod As MethodInfo
        Get
            Return _selectedMethod
        End Get
        Set(value As MethodInfo)
            _selectedMethod = value
            _userMadeChanges.Invoke()
            OnPropertyChanged(NameOf(SelectedMethod))
            OnPropertyChanged(NameOf(SelectedMethodName))
        End Set
    End Property

    Public ReadOnly Property SelectedMethodName As String
        Get
            If _selectedMethod Is Nothing Then Return String.Empty
            Return _selectedMethod.Name
        End Get
    End Property

    Public ReadOnly Property Items As IEnumerable(Of MethodInfo)
        Get
            Return _items
        End Get
    End Property

    ''' <summary>
    ''' Reads the list again and selects the method named currentRef, or none.
    ''' </summary>
    Public Sub CreateMethods(currentRef As String)
        _items = _getValues.Invoke().ToList()
        OnPropertyChanged(NameOf(Items))
        SelectedMethod = _items.FirstOrDefault(Function(m) m.Name = currentRef)
    End Sub

    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' A pick list of enum members for one activity argument, which holds the chosen member's value.
''' </summary>
Public Class SelectedEnumProperty
    Implements INotifyPropertyChanged

    Private ReadOnly _userMadeChanges As Action
    Private ReadOnly _getValues As Func(Of IEnumerable(Of EnumValue))
    Private _items As List(Of EnumValue)
    Private _selectedValue As EnumValue

    Public Sub New(userMadeChanges As Action, getValues As Func(Of IEnumerable(Of EnumValue)))
        _userMadeChanges = userMadeChanges
        _getValues = getValues
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property SelectedValue As EnumValue
        Get
            Return _selectedValue
        End Get
        Set(value As EnumValue)
            _selectedValue = value
            _userMadeChanges.Invoke()
            OnPropertyChanged(NameOf(SelectedValue))
        End Set
    End Property

    Public ReadOnly Property Items As IEnumerable(Of EnumValue)
        Get
            Return _items
        End Get
    End Property

    ''' <summary>
    ''' Reads the list again and selects the member whose value equals currentValue, or none.
    ''' </summary>
    Public Sub CreateValues(currentValue As Object)
        _items = _getValues.Invoke().ToList()
        OnPropertyChanged(NameOf(Items))
        SelectedValue = _items.FirstOrDefault(Function(v) currentValue IsNot Nothing AndAlso
                                                          Object.Equals(System.Convert.ChangeType(v.Value, currentValue.GetType()), currentValue))
    End Sub

    Private Sub OnPropertyChanged(propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class

''' <summary>
''' Builds a type pick list over the argument propertyName of the designer's activity. The list
''' starts at the type the argument names; a choice made later is written back to the argument.
''' </summary>
Public NotInheritable Class SelectedTypePropertyHelper

    Private Sub New()
    End Sub

    Public Shared Function Create(activityDesigner As ActivityDesigner, values As Func(Of IEnumerable(Of Type)), selectionChanged As Action, propertyName As String) As SelectedTypeProperty
        Dim valueProperty = activityDesigner.ModelItem.Properties(propertyName)
        Dim loading = True
        Dim result As SelectedTypeProperty = Nothing
        result = New SelectedTypeProperty(Sub()
                                              If loading Then Return
                                              SetLiteral(valueProperty, result.SelectedType?.Name)
                                              selectionChanged?.Invoke()
                                          End Sub, values)
        result.CreateTypes(CStr(GetLiteral(valueProperty)))
        loading = False
        Return result
    End Function
End Class

''' <summary>
''' Builds a method pick list over the argument propertyName of the designer's activity, like
''' SelectedTypePropertyHelper.
''' </summary>
Public NotInheritable Class SelectedMethodPropertyHelper

    Private Sub New()
    End Sub

    Public Shared Function Create(activityDesigner As ActivityDesigner, values As Func(Of IEnumerable(Of MethodInfo)), selectionChanged As Action, propertyName As String) As SelectedMethodProperty
        Dim valueProperty = activityDesigner.ModelItem.Properties(propertyName)
        Dim loading = True
        Dim result As SelectedMethodProperty = Nothing
        result = New SelectedMethodProperty(Sub()
                                                If loading Then Return
                                                SetLiteral(valueProperty, result.SelectedMethod?.Name)
                                                selectionChanged?.Invoke()
                                            End Sub, values)
        result.CreateMethods(CStr(GetLiteral(valueProperty)))
        loading = False
        Return result
    End Function
End Class

''' <summary>
''' Builds an enum pick list over the argument propertyName of the designer's activity, like
''' SelectedTypePropertyHelper; the argument holds the member's value.
''' </summary>
Public NotInheritable Class SelectedEnumPropertyHelper

    Private Sub New()
    End Sub

    Public Shared Function Create(activityDesigner As ActivityDesigner, values As Func(Of IEnumerable(Of EnumValue)), selectionChanged As Action, propertyName As String) As SelectedEnumProperty
        Dim valueProperty = activityDesigner.ModelItem.Properties(propertyName)
        Dim loading = True
        Dim result As SelectedEnumProperty = Nothing
        result = New SelectedEnumProperty(Sub()
                                              If loading Then Return
                                              SetLiteral(valueProperty, result.SelectedValue?.Value)
                                              selectionChanged?.Invoke()
                                          End Sub, values)
        result.CreateValues(GetLiteral(valueProperty))
        loading = False
        Return result
    End Function
End Class
